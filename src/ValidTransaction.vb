' Checks one transaction and reports which fields fail as a string of short codes.
' IsValidTransaction runs the ps_validTransaction procedure and takes the contact from the first
' result table, the company and invoice from the second, and the item lines from the third. It
' then tests the fields in a fixed order and either collects every failure or returns at the first
' one. The text helpers return "" or Nothing for success; the lookup helpers return a matching row
' count, and they return 0 when they fail. Each lookup builds its query in the shared SQl field,
' so the instance holds only the latest query.
Imports DataAccess
Imports System.Text.RegularExpressions
Imports System.Text
Public Class ValidTransaction
    ''' <summary>
    ''' objValidation supplies the email, website and trim checks used below.
    ''' </summary>
    Dim objData As New clsDataAccess()
    Dim objValidation As New DataValidation()
    ''' <summary>
    ''' Holds the procedure's result after IsValidTransaction runs, and is replaced on each call.
    ''' </summary>
    Dim DS As DataSet
    Dim SQl As String

    ''' <summary>
    ''' Returns a comma-terminated code list such as "FName,email," or "" when all fields pass. When
    ''' validateall is False it stops at the first failure. An exception is passed on to the caller.
    ''' </summary>
    Function IsValidTransaction(ByVal tranId As Integer, ByVal validateall As Boolean, ByVal pDealerId As String, ByVal pCategoryId As String) As String


        Dim Last_name, First_name, email, bphone, hphone, role, website, Errs, invoicedate, invoicenumber, Store_Id As String
        Dim salesperson As Integer
        Dim pIsActive As Short
        Dim i, j As Integer
        Dim record As Integer = 0
        Dim strErr As New StringBuilder
        ' The item arrays are sized to the item rows when these are read.
        Dim arritemcat_id_fk(100) As String
        Dim arritemshort_name(100) As String
        Dim arrqty(100) As Integer
        Dim pCompany, pCity, pMainPhone, pFax, pLocationName, pAddress, pZip As String
        Dim pEmployeeCount, pEmailAddress As String
        Dim pIndustry, pSic As Integer
        Dim pStateId As Short
        Dim pIsCompActive As Integer
        Dim pDealerStatusId As Short
        Dim pAnnualRevenue As String
        Try
            ' The procedure must return at least three tables. A missing table raises an
            ' exception, which the Catch passes on.
            DS = objData.RunSPReturnDataSet("ps_validTransaction", New SqlClient.SqlParameter("@TranId", tranId))
            ' Only the first row of each of the first two tables is read. When a table is empty
            ' its fields stay Nothing, and Nothing = "" is True in Visual Basic, so an absent
            ' contact row fails the FName, LName and role checks.
            If DS.Tables(0).Rows.Count > 0 Then
                With DS.Tables(0)
                    ' A null column value cannot convert to the target type and raises an
                    ' exception here, which reaches the caller.
                    First_name = .Rows(0).Item("first_name")
                    Last_name = .Rows(0).Item("last_name")
                    email = .Rows(0).Item("EMAIL")
                    bphone = .Rows(0).Item("BUSINESS_PHONE")
                    hphone = .Rows(0).Item("MAIN_PHONE")
                    website = .Rows(0).Item("WEBSITE")
                    role = .Rows(0).Item("ROLE_FK")
                    Store_Id = .Rows(0).Item("JOB_TITLE_FK")
                    pIsActive = .Rows(0).Item("IS_ACTIVE")
                End With
            End If
            If DS.Tables(1).Rows.Count > 0 Then
                With DS.Tables(1)
                    pCompany = .Rows(0).Item("Cmp_name")
                    pEmployeeCount = .Rows(0).Item("Employee_count")
                    pAnnualRevenue = .Rows(0).Item("Annual_Revenue")
                    pMainPhone = .Rows(0).Item("Telephone")
                    pFax = .Rows(0).Item("Fax")
                    pEmailAddress = .Rows(0).Item("Email")
                    pIsCompActive = .Rows(0).Item("Is_Active")
                    pIndustry = .Rows(0).Item("INDUSTRY")
                    pSic = .Rows(0).Item("SIC")
                    pLocationName = .Rows(0).Item("LOCATION_NAME")
                    pAddress = .Rows(0).Item("ADDRESS")
                    pCity = .Rows(0).Item("CITY")
                    pStateId = .Rows(0).Item("STATE_FK")
                    pZip = .Rows(0).Item("ZIP")
                    pDealerStatusId = .Rows(0).Item("ISACTIVE")
                    invoicedate = .Rows(0).Item("invoice_date")
                    invoicenumber = .Rows(0).Item("invoice_no")
                    salesperson = .Rows(0).Item("sales_person")
                End With
            End If
            If DS.Tables(2).Rows.Count > 0 Then
                ReDim arritemcat_id_fk(DS.Tables(2).Rows.Count - 1), arritemshort_name(DS.Tables(2).Rows.Count - 1), arrqty(DS.Tables(2).Rows.Count - 1)
                ' After this loop, record equals the row count (for example 3 after rows 0 to 2),
                ' and the item loops below use it as their bound. With no item rows it stays 0,
                ' and those loops do not run.
                For record = 0 To DS.Tables(2).Rows.Count - 1
                    arritemcat_id_fk(record) = DS.Tables(2).Rows(record).Item("serial_no")
                    arritemshort_name(record) = DS.Tables(2).Rows(record).Item("item_short_name")
                    arrqty(record) = DS.Tables(2).Rows(record).Item("qty")
                Next
            End If




            ' Each check appends a code followed by a comma. With validateall False the builder is
            ' returned as soon as it holds any code, so the result names only the first failure,
            ' such as "LName,".
            If (first_name = "") Then

                strErr.Append("FName,")
                If validateall = False Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If

            If (Last_name = "") Then
                strErr.Append("LName,")
                If validateall = False Then
                    Errs = strErr.ToString()
                    Exit Try
                End If

            End If
            ' Phone, email and website are optional. An empty value is not checked, while a
            ' non-empty one fails when its helper returns anything other than "" or Nothing.
            If (bphone <> "") Then
                If (isValidPhone(bphone) <> "") Then
                    strErr.Append("bphone,")

                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If

            If hphone <> "" Then
                If (isValidPhone(hphone) <> "") Then
                    strErr.Append("hphone,")

                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If
            If email <> "" Then
                If (ISvalidEmail(email) <> "") Then

                    strErr.Append("email,")

                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If


            If website <> "" Then
                If (isvalidwebsite(website) <> "") Then
                    strErr.Append("website,")
                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If

            ' A role of "0" counts as missing, the same as an empty one.
            If role = "" Or role = "0" Then
                strErr.Append("role,")
                If validateall = False Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If

            ' Under validateall False, an empty date returns at once. A date that fails
            ' isvaliddate is appended without returning here, and the check after this block then
            ' returns it.
            If invoicedate = "" Then
                strErr.Append("date,")
                If validateall = False Then
                    Errs = strErr.ToString()
                    Exit Try

                End If
            ElseIf (isvaliddate(invoicedate) <> "") Then
                strErr.Append("date,")
            End If

            If validateall = False And strErr.ToString <> "" Then
                Errs = strErr.ToString()
                Exit Try
            End If

            ' A zero sales person is appended without an early return in this branch. Any later
            ' check that tests the whole builder returns it.
            If salesperson = 0 Then
                strErr.Append("sPerson,")


            Else
                ' isValidSalesPerson gives a count of matching active employees, so 0 means the id
                ' was not found or the lookup failed.
                If (isValidSalesPerson(salesperson, pCategoryId) = 0) Then

                    strErr.Append("sPerson,")

                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try
                End If
            End If

            If invoicenumber = "" Then
                strErr.Append("invoicenumber,")
                If validateall = False Then
                    Errs = strErr.ToString()
                    Exit Try
                End If

            End If

            ' Each zero quantity adds "qty," and its zero-based row index, so a zero in the second
            ' item row gives "qty,1,".
            For j = 0 To record - 1
                If arrqty(j) = 0 Or Not IsNumeric(arrqty(j)) Then
                    strErr.Append("qty,")
                    strErr.Append(j & ",")
                    If validateall = False And strErr.ToString <> "" Then
                        Errs = strErr.ToString()
                        Exit Try
                    End If

                End If
            Next
            ' Serial codes also carry the row index, such as "Serial,0," for an empty serial in
            ' the first row.
            For i = 0 To record - 1
                If arritemcat_id_fk(i) = "" Then
                    strErr.Append("Serial,")
                    strErr.Append(i & ",")
                    If validateall = False Then
                        Errs = strErr.ToString()
                        Exit Try
                    End If

                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try

                End If

            Next


            ' An item name fails when it is empty or when isValidItemNumber finds no item_mst row
            ' with that short name.
            For i = 0 To record - 1

                If arritemshort_name(i) = "" Then
                    strErr.Append("Item,")
                    strErr.Append(i & ",")
                    If validateall = False Then
                        Errs = strErr.ToString()
                        Exit Try
                    End If
                ElseIf isValidItemNumber(arritemshort_name(i)) = 0 Then
                    strErr.Append("Item,")
                    strErr.Append(i & ",")
                End If
                If validateall = False And strErr.ToString <> "" Then
                    Errs = strErr.ToString()
                    Exit Try

                End If
            Next

            ' Reached when no early return happened. With validateall True it holds every failure,
            ' and "" means all checks passed.
            Errs = strErr.ToString()
        Catch ex As Exception
            ' The rethrow keeps the original exception and its stack for the caller.
            Throw
        End Try

        Return Errs

    End Function

    ''' <summary>
    ''' The result of frmCheck is passed through, and IsValidTransaction reads any non-empty text as
    ''' a failure.
    ''' </summary>
    Function ISvalidEmail(ByVal email As String) As String
        Return objValidation.frmCheck("Email", email, "", "", "no", "yes")
    End Function

    Function isvalidwebsite(ByVal website As String) As String
        Return objValidation.frmCheck("Website", website, "", "", "no", "yes")
    End Function

    ''' <summary>
    ''' Returns "date" when the text is not a date or, written with "/", its first part is above 12,
    ''' so "13/01/2020" is rejected and "2020-01-15" passes. Otherwise it returns Nothing, which
    ''' callers' &lt;&gt; "" test treats as valid.
    ''' </summary>
    Public Function isvaliddate(ByVal InvoiceDate As String) As String
        Const strLookingFor As String = "/"
        If IsDate(InvoiceDate) = False Then
            Return "date"
        ElseIf InvoiceDate.Contains(strLookingFor) AndAlso CDbl(InvoiceDate.Split(strLookingFor)(0)) > 12 Then
            Return "date"
        End If
    End Function
    'IsValidPostalCode(ByVal postal As String) return string
    Public Function isValidPostalCode(ByVal postal As String) As String
        '        Checks a US ZIP Code for correct syntax
        Dim iPC As Integer
        Try
            ' For example, "12345" passes, "1234" fails on length, and "1234a" fails when CInt
            ' throws inside the Try.
            If Len(postal) <> 5 Then ' Checks length
                Return "postal"
            End If
            iPC = CInt(postal) 'nothing associated with this testing of chars 1 through 5
        Catch err As Exception
            Return "postal"
        End Try
        Return ""
    End Function
    Public Function isValidPhone(ByVal phone As String) As String

        ' The pattern is anchored only at the start and tests one character, so "5x" matches and
        ' "x5" does not.
        Dim objPhone As New Regex("^[0-9\-]")
        ' validphone starts as Nothing, so a match returns Nothing, which callers' <> "" test
        ' treats as valid. A failure returns the message text.
        Dim validphone As String

        If objPhone.IsMatch(phone) = False Then
            validphone = validphone + "<br> - Invalid Telephone"
            Return validphone
        Else
            Return validphone
        End If

    End Function

    ''' <summary>
    ''' Counts ITEM_DETAIL_MST rows for the item's short name, the dealer and the serial. Any
    ''' exception is swallowed, and the function then returns 0.
    ''' </summary>
    Public Function isvalidSerialNumber(ByVal serial As String, ByVal item As String, ByVal pDealerId As String) As Integer

        Try
            SQl = "SELECT COUNT(0) FROM ITEM_DETAIL_MST  WHERE Item_id_fk = (SELECT Item_id FROM ITEM_MST WHERE Item_Short = '" & Replace(item, "'", "''") & "')  AND dealer_id = '" & Replace(pDealerId, "'", "''") & "'AND Item_SerialNo ='" & Replace(serial, "'", "''") & "'"
            Return objData.RunSQLReturnRecordCount(SQl)

        Catch ex As Exception

        End Try
    End Function

    Public Function isValidItemNumber(ByVal item As String) As Integer
        Try
            ' Returns the number of item_mst rows with this short name, so 0 means the item is
            ' unknown. Any exception likewise yields 0.
            SQl = "SELECT COUNT(0) FROM item_mst WHERE item_short ='" & Replace(item, "'", "''") & "'"
            Return objData.RunSQLReturnRecordCount(SQl)

        Catch ex As Exception

        End Try
    End Function

    Public Function isValidSalesPerson(ByVal salesperson As Integer, ByVal pCategoryId As String) As Integer
        Try
            ' Counts active employees with this id when the category is "5", and none otherwise.
            SQl = ""
            If pCategoryId = "5" Then
                SQl = "SELECT COUNT(0) FROM EMPLOYEE_DTL WHERE EMPLOYEE_DTL.isactive = 1 AND Emp_id_pk = " & salesperson
            End If


            Return objData.RunSQLReturnRecordCount(SQl)

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Counts stores that match the given store id, either as the bare Dealer_Storeid or as the
    ''' dealer id followed by the store id left-padded with zeros to six digits. With Dealer_id "12"
    ''' and Dealer_Storeid "34", the joined form is "12000034".
    ''' </summary>
    Public Function isValidStoreId(ByVal store As String, ByVal pCategoryId As String, ByVal pRole As String, ByVal pDealerId As String, ByVal pLoginId As String, ByVal pStoreId As String) As Integer
        'If (user given storeid = StoreId or Dealer_StoreId) Then I am using the Or clause.
        Try
            SQl = ""
            ' Category "5" matches stores of user pLoginId. Roles 5, 9, 10 and 11 match stores of
            ' user pDealerId when pStoreId is "0", and otherwise stores of employee pLoginId. Any
            ' other case leaves SQl empty.
            If pCategoryId = "5" Then

                SQl = " SELECT COUNT(0) FROM STORE_DTL,USER_DETAIL  WHERE User_id_pk = User_id_fk AND (Dealer_id + '' + REPLICATE(0, 6 - LEN(Dealer_Storeid)) + Dealer_Storeid =  '" & Replace(objValidation.myTrim(store), "'", "''") & "' OR Dealer_Storeid = '" & Replace(objValidation.myTrim(store), "'", "''") & "')  AND User_id_pk = '" & Replace(pLoginId, "'", "''") & "'"
            ElseIf pRole = "5" Or pRole = "9" Or pRole = "10" Or pRole = "11" Then
                If pStoreId = "0" Then
                    SQl = "SELECT COUNT(0) FROM STORE_DTL,USER_DETAIL  WHERE User_id_pk = User_id_fk AND (Dealer_id + '' + REPLICATE(0, 6 - LEN(Dealer_Storeid)) + Dealer_Storeid =  '" & Replace(objValidation.myTrim(store), "'", "''") & "' OR Dealer_Storeid = '" & Replace(objValidation.myTrim(store), "'", "''") & "')  AND User_id_pk = " & CLng(pDealerId)
                Else
                    SQl = "SELECT COUNT(0) FROM Store_Dtl,  Employee_Dtl WHERE Employee_dtl.User_id_fk = Store_dtl.User_id_fk AND ('" & Replace(pDealerId, "'", "''") & "' + Replicate(0,6 - LEN(Dealer_Storeid)) + Dealer_Storeid = '" & Replace(objValidation.myTrim(store), "'", "''") & "' OR Dealer_storeid='" & Replace(objValidation.myTrim(store), "'", "''") & "') AND Emp_id_pk = " & CLng(pLoginId)
                End If
            End If

            Return objData.RunSQLReturnRecordCount(SQl)

        Catch ex As Exception

        End Try
    End Function

    Public Function isValidState(ByVal state As String) As Integer
        Try
            ' A non-numeric state makes CLng throw, which is caught, so the function returns 0,
            ' the same as for an unknown state.
            SQl = "SELECT COUNT(0) FROM STATES WHERE STATE_ID_PK = " & CLng(state)
            Return objData.RunSQLReturnRecordCount(SQl)

        Catch ex As Exception

        End Try
    End Function


End Class
