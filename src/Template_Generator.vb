Imports System.Data.SqlClient
Imports System.Web
Imports System.Text
Imports System.Web.UI.WebControls


Public Class Template_Generator
    ''' <summary>
    ''' Data access object used by the column-name list and by every database-backed check in both
    ''' validators.
    ''' </summary>
    Dim objDataAccess As DataAccess.clsDataAccess = New DataAccess.clsDataAccess

#Region "Properties"

    ''' <summary>
    ''' Holds the STATES key found by the last successful 'state' check in ValidateColumn. A failed
    ''' check leaves the earlier value in place, and nothing in this class resets it.
    ''' </summary>
    Dim _stateID As Integer = 0
    Public Property StateId() As Integer
        Get
            Return _stateID
        End Get
        Set(ByVal value As Integer)
            _stateID = value
        End Set
    End Property

    ''' <summary>
    ''' Internal user key for the dealer code matched by ValidateColumn's 'dealerid' check. It keeps
    ''' its prior value when a later lookup fails.
    ''' </summary>
    Dim _dealerId As Integer = 0
    Public Property DealerId() As Integer
        Get
            Return _dealerId
        End Get
        Set(ByVal value As Integer)
            _dealerId = value
        End Set
    End Property

    ''' <summary>
    ''' Store key matched by the 'storeid' check. It keeps its prior value when a later lookup
    ''' fails.
    ''' </summary>
    Dim _storeId As Integer = 0
    Public Property StoreId() As Integer
        Get
            Return _storeId
        End Get
        Set(ByVal value As Integer)
            _storeId = value
        End Set
    End Property

    ''' <summary>
    ''' Priority key from the 'priority' check in ValidateColumn, scoped to the dealer code passed
    ''' in that call.
    ''' </summary>
    Dim _priorityId As Integer = 0
    Public Property PriorityId() As Integer
        Get
            Return _priorityId
        End Get
        Set(ByVal value As Integer)
            _priorityId = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the 'manufacturer' check and read back by the 'item' check. On one instance, the
    ''' manufacturer column must therefore be validated before the item column of the same row, or
    ''' items are compared with 0 or with the previous row's manufacturer.
    ''' </summary>
    Dim _manufacturerId As Integer = 0
    Public Property ManufacturerId() As Integer
        Get
            Return _manufacturerId
        End Get
        Set(ByVal value As Integer)
            _manufacturerId = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fills a drop-down from the stored procedure called with call type 3, showing Column_Name and
    ''' posting Column_Id.
    ''' </summary>
    Public Sub Populate_ColumnName(ByVal pDropDown As DropDownList)
        Dim dsTemp As DataSet = objDataAccess.RunSPReturnDataSet("PS_TEMPLATEGENERATOR", New SqlParameter("@CALL_TYPE", 3))

        pDropDown.DataSource = dsTemp
        pDropDown.DataTextField = "Column_Name"
        pDropDown.DataValueField = "Column_Id"
        pDropDown.DataBind()


        ' Inserted after DataBind because binding rebuilds the item list. The placeholder ends up
        ' at index 0 with value -1, so a caller can tell that no column was chosen.
        pDropDown.Items.Insert(0, New ListItem("--Select--", -1))
    End Sub

    ''' <summary>
    ''' Returns the trimmed value, or an empty string for Nothing or empty input.
    ''' </summary>
    Public Function myTrim(ByVal s As String) As String
        ' VB string comparison treats Nothing as equal to String.Empty, so Nothing takes the outer
        ' Else branch and the inner test only ever sees non-empty text.
        If s <> String.Empty Then
            If s Is Nothing OrElse s.Length = 0 Then
                Return ""
            Else
                Return s.Trim()
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Turns a database field into text: DBNull becomes an empty string, anything else becomes its
    ''' trimmed ToString.
    ''' </summary>
    Public Function myDBNull(ByVal strVal) As String
        If strVal Is DBNull.Value Then Return ""
        Return strVal.ToString.Trim()
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal, e.g. O'Neil becomes
    ''' O''Neil. Blank or whitespace-only input returns an empty string, while other input is
    ''' returned untrimmed.
    ''' </summary>
    Public Function SQLEscape(ByVal s As String) As String
        If myTrim(s) = "" Then Return ""
        Return s.Replace("'", "''")
    End Function


#End Region

#Region "Upload Validation Function"

    ''' <summary>
    ''' Checks one uploaded cell and returns strError with any new messages appended, so an
    ''' unchanged strError means the cell passed. The order is mandatory check, length check,
    ''' subtype check, then data type check. The first two return at once, while the last two can
    ''' both add messages. Lookup subtypes also store the matched key in the matching property.
    ''' sDealerId is the dealer code that scopes the storeid, priority, campaign, manufacturer and
    ''' item lookups.
    ''' </summary>
    Public Function ValidateColumn(ByVal strType As String, ByVal iCloumnLength As Integer, ByVal strValue As String, ByVal strError As String, ByVal strField As String, ByVal mandatory As Boolean, ByVal sSubType As String, ByVal sDealerId As String) As String
        ' Trimmed before every check, so surrounding spaces neither count toward the length limit
        ' nor block a match.
        strValue = myTrim(strValue)
        sSubType = myTrim(sSubType)

        ''Check Mandatory Fields
        If mandatory = True Then
            If strValue.Trim.Length = 0 Then
                strError += "<br> - " + strField + " is mandatory field..."
                Return strError
            End If
        End If

        ''Check Length of Field
        If strValue.Length > iCloumnLength Then
            ' Length is measured after trimming. A 6-character value with a limit of 5 stops here,
            ' before any subtype or type check.
            strError += "<br> - " + strField + " has invalid length..."
            Return strError
        End If

        ''Applying Subtype Check on Upload
        Dim sQuery As String
        Dim sdr As SqlDataReader
        ' Subtype checks run only when both the subtype and the value are non-empty, so a blank
        ' optional cell skips them. A regex subtype only sets regexObj here and is tested after
        ' the Select, while lookup subtypes append their own messages.
        If sSubType <> "" And strValue <> "" Then
            sSubType = sSubType.ToLower.Trim
            Dim regexObj As Text.RegularExpressions.Regex
            Select Case sSubType
                Case "zipcode"
                    ' Five digits with an optional four-digit suffix, e.g. 12345 or 12345-6789.
                    ' When the value is 00000 or 00000-0000, the conditional takes its empty first
                    ' branch, which then needs end of text at position 0, so both all-zero forms
                    ' fail.
                    regexObj = New System.Text.RegularExpressions.Regex("^(?(^00000(|-0000))|(\d{5}(|-\d{4})))$")
                Case "email"
                    regexObj = New System.Text.RegularExpressions.Regex("\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*")
                Case "telephone"
                    regexObj = New System.Text.RegularExpressions.Regex("^[0-9]")
                Case "state"
                    ' Accepts either the short code or the full state name.
                    sQuery = "select state_id_pk from STATES where state_short='" & SQLEscape(strValue) & "' or state='" & SQLEscape(strValue) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    Else
                        sdr.Read()
                        ' Only the first matching row is read.
                        Me.StateId = sdr("state_id_pk")
                    End If
                    sdr.Close()
                Case "dealerid"
                    ' The dealer code maps to the dealer's internal user key, which the other
                    ' lookups reach through the same subquery.
                    sQuery = "select user_id_pk from user_Detail where dealer_id='" & SQLEscape(strValue) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    Else
                        sdr.Read()
                        Me.DealerId = sdr("user_id_pk")
                    End If
                    sdr.Close()
                Case "storeid"
                    ' The uploaded store value is the dealer code followed by the store number
                    ' left-padded with zeros to six characters. For example, dealer code AB with
                    ' store 12 must be given as AB000012, and only stores of the dealer named by
                    ' sDealerId match.
                    sQuery = "select Store_id_pk from store_dtl,user_detail where user_id_pk = user_id_fk and user_id_fk = (SELECT USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "') and dealer_id+''+Replicate(0,6-len(Dealer_Storeid))+Dealer_Storeid = '" & SQLEscape(strValue) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    Else
                        sdr.Read()
                        Me.StoreId = sdr("Store_id_pk")
                    End If
                    sdr.Close()
                Case "priority"
                    ' Three spellings match the same row: with P_VALUE 1 and P_NAME High, the
                    ' value may be 1-High, 1 or High. Rows must belong to the dealer named by
                    ' sDealerId.
                    sQuery = "SELECT P_Id_Pk FROM PRIORITY_MST WHERE (CAST(P_VALUE AS VARCHAR)+'-'+P_NAME='" & SQLEscape(strValue) & "' OR CAST(P_VALUE AS VARCHAR)='" & SQLEscape(strValue) & "' OR P_NAME='" & SQLEscape(strValue) & "') AND DEALER_ID_FK=(SELECT USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "')"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    Else
                        sdr.Read()
                        Me.PriorityId = sdr("P_Id_Pk")
                    End If
                    sdr.Close()
                Case "country"
                    ' Only tests that the country id exists; no property records it.
                    sQuery = "select countryid from country where countryid='" & SQLEscape(strValue) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    End If
                    sdr.Close()
                Case "campaign"
                    ' The value is read as prefix-name. The prefix picks the table, and only the
                    ' piece after the first hyphen is the campaign name, so EMC-Spring-Sale looks
                    ' up spring. Prefixes are compared case-insensitively, and any other prefix
                    ' adds no message.
                    Dim CampParameter As String() = strValue.Split("-")
                    If CampParameter(0).ToLower.Trim = "dmc" Or CampParameter(0).ToLower.Trim = "emc" Or CampParameter(0).ToLower.Trim = "eve" Then
                        ' A value with no hyphen yields an empty campaign name for the lookup.
                        Dim sCampName As String = If(CampParameter.Length > 1, CampParameter(1), "").Trim.ToLower
                        If CampParameter(0).ToLower.Trim = "dmc" Then
                            sQuery = "select Camp_Order_Name From tbl_DMC_Generation Where Camp_Order_Name = '" + SQLEscape(sCampName) + "' AND Dealer_Id_Fk = (SELECT USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "')"
                        ElseIf CampParameter(0).ToLower.Trim = "emc" Then
                            sQuery = "select Camp_Order_Name From tbl_EMC_Generation Where Camp_Order_Name = '" + SQLEscape(sCampName) + "' AND Dealer_Id_Fk = (SELECT USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "')"
                        ElseIf CampParameter(0).ToLower.Trim = "eve" Then
                            sQuery = "select Camp_Order_Name From tbl_Event_Order Where Camp_Order_Name = '" + SQLEscape(sCampName) + "' AND Dealer_Id_Fk = (SELECT USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "')"
                        End If
                        sdr = objDataAccess.RunSQLReturnDR(sQuery)
                        If sdr.HasRows = False Then
                            strError += "<br> - Invalid " + strField + "..."
                            ValidateColumn = strError
                        End If
                        sdr.Close()
                    End If
                Case "manufacturer"
                    ' The dealer code is first turned into its numeric user key, left at 0 when
                    ' the code is not found, because the next query compares against a list of
                    ' keys.
                    Dim iDealerId As Integer = 0
                    sQuery = "SELECT ISNULL(USER_ID_Pk,0)USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows AndAlso sdr.Read() Then
                        iDealerId = sdr("USER_ID_Pk")
                    End If
                    sdr.Close()

                    ' Searches user category 13 rows by name. Wrapping both the stored comma list
                    ' and the key in commas forces a whole-entry match, so key 12 matches 5,12 but
                    ' key 1 does not.
                    sQuery = "select user_id_pk from user_detail where user_cat_id_fk=13 and user_Name ='" & SQLEscape(strValue) & "' and ','+associatedDealer+',' LIKE '%," & iDealerId & ",%'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    Else
                        sdr.Read()
                        Me.ManufacturerId = sdr("user_id_pk")
                    End If
                    sdr.Close()
                Case "item"
                    Dim iDealerId As Integer = 0
                    sQuery = "SELECT ISNULL(USER_ID_Pk,0)USER_ID_Pk FROM USER_DETAIL WHERE DEALER_ID='" & SQLEscape(sDealerId) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows AndAlso sdr.Read() Then
                        iDealerId = sdr("USER_ID_Pk")
                    End If
                    sdr.Close()

                    ' Relies on ManufacturerId from an earlier manufacturer check on this
                    ' instance. The dealer key is matched in Dealer_Ids with the same comma
                    ' wrapping.
                    sQuery = "select * from item_mst where item_short='" & SQLEscape(strValue) & "' and ','+Dealer_Ids+',' LIKE '%," & iDealerId & ",%' and manufacture_ids = " & Me.ManufacturerId & ""
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows = False Then
                        strError += "<br> - Invalid " + strField + "..."
                        ValidateColumn = strError
                    End If
                    sdr.Close()
                Case Else
                    ' An unknown subtype adds this message but does not stop the data type check
                    ' below.
                    strError += "<br> Passed Type is not available in your Code"
            End Select

            ' Only the zipcode, email and telephone cases set regexObj, so lookup subtypes fall
            ' through to the Else and keep whatever they appended.
            If Not regexObj Is Nothing Then
                If Not regexObj.IsMatch(strValue) Then
                    strError += "<br> - Invalid " + strField + "..."
                    ValidateColumn = strError
                Else
                    ValidateColumn = strError
                End If
            Else
                ValidateColumn = strError
            End If
        Else
            ValidateColumn = strError
        End If

        ''Applying Data Type Check on Upload
        If strValue <> "" Then
            ' The data type check also skips blank values, so a blank optional cell returns
            ' strError unchanged.
            strType = strType.ToLower.Trim
            Dim regexObj As Text.RegularExpressions.Regex
            Select Case strType
                Case "varchar"
                    ' Letters, digits, whitespace and the symbols & . @ - _ ' / \ are accepted;
                    ' any other character, such as a comma, fails.
                    regexObj = New System.Text.RegularExpressions.Regex("^[a-zA-Z0-9&\s.\@\-_'\/\\]+$")
                Case "int"
                    regexObj = New System.Text.RegularExpressions.Regex("^[0-9\.\-]+$") ''Keeping Negative value in DataBase
                Case "date"
                    ' Looks for one or two digits, a slash, one or two digits, a slash and four
                    ' digits.
                    regexObj = New System.Text.RegularExpressions.Regex("\d{1,2}\/\d{1,2}/\d{4}")
                Case Else
                    ' Unknown data types add a message and leave regexObj Nothing, so the Else
                    ' below returns the accumulated text.
                    strError += "<br> Passed Type is not available in your Code"
            End Select

            If Not regexObj Is Nothing Then
                If Not regexObj.IsMatch(strValue) Then
                    strError += "<br> - " + strField + " is invalid data type..."
                    ValidateColumn = strError
                Else
                    ValidateColumn = strError
                End If
            Else
                ValidateColumn = strError
            End If
        Else
            ValidateColumn = strError
        End If

    End Function

    ''' <summary>
    ''' Checks one value entered at runtime and returns either the value itself, a key looked up
    ''' from it, or a message; bIsValid tells the caller which. bIsValid is left untouched when
    ''' either input is empty, for any unlisted type, and for campaign values without a known
    ''' prefix, so callers need to set it first. sLoginId is the dealer's user key, read through Val
    ''' so non-numeric text becomes 0. sStoreId scopes the salesperson lookup.
    ''' </summary>
    Public Function ValidateRuntimeColumnData(ByVal sColumnType As String, ByVal sColumnData As String, ByRef bIsValid As Boolean, ByRef sLoginId As String, Optional ByVal sColumnName As String = "", Optional ByVal sStoreId As String = "0") As String

        Dim sQuery As String
        Dim sdr As SqlDataReader
        Dim sRetVal As String = ""

        ' An empty type or empty data skips all checks and echoes the data back.
        If sColumnType <> "" And sColumnData <> "" Then
            Dim regexObj As Text.RegularExpressions.Regex
            Select Case sColumnType.ToLower.Trim
                Case "name"
                    ' Same character set as the upload varchar check, but without @.
                    regexObj = New System.Text.RegularExpressions.Regex("^[a-zA-Z0-9&\s.\-_'\/\\]+$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "telephone"
                    regexObj = New System.Text.RegularExpressions.Regex("^[0-9\-]")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "value"
                    regexObj = New System.Text.RegularExpressions.Regex("^[0-9\.\-]+$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "address"
                    ' Address text may also contain : # , ( and ).
                    regexObj = New System.Text.RegularExpressions.Regex("^[a-zA-Z0-9\s\.\-_'\:\#\,\&\/\\(\)]+$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "city"
                    ' City allows only letters, digits, whitespace and apostrophes.
                    regexObj = New System.Text.RegularExpressions.Regex("^[a-zA-Z0-9\s\']+$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "state"
                    sQuery = "SELECT state_id_pk FROM STATES WHERE state_short = '" & SQLEscape(sColumnData.Trim) & "' OR state = '" & SQLEscape(sColumnData.Trim) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid State"
                        bIsValid = False
                    End If
                    sdr.Close()
                ' Same lookup as state, but the result is the numeric state_id_pk rather than the
                ' text typed in.
                Case "stateid"
                    sQuery = "SELECT state_id_pk FROM STATES WHERE state_short = '" & SQLEscape(sColumnData.Trim) & "' OR state = '" & SQLEscape(sColumnData.Trim) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows Then
                        If sdr.Read Then
                            sRetVal = sdr("state_id_pk")
                        End If
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid State"
                        bIsValid = False
                    End If
                    sdr.Close()
                Case "postalcode"
                    ' Same postal pattern as the upload zipcode check, so the all-zero codes fail
                    ' here too.
                    regexObj = New System.Text.RegularExpressions.Regex("^(?(^00000(|-0000))|(\d{5}(|-\d{4})))$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "email"
                    regexObj = New System.Text.RegularExpressions.Regex("\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "website"
                    regexObj = New System.Text.RegularExpressions.Regex("[wW]{3}.\w+.\w+")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "valid"
                    ' Only the single characters 0 or 1 pass.
                    regexObj = New System.Text.RegularExpressions.Regex("^(0|1)$")
                    If regexObj.IsMatch(sColumnData) Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid " & sColumnName
                        bIsValid = False
                    End If
                Case "priority"
                    ' Matches value-name, value or name within the dealer given by sLoginId, and
                    ' returns P_Id_Pk instead of the text.
                    sQuery = "SELECT P_Id_Pk FROM PRIORITY_MST WHERE (CAST(P_VALUE AS VARCHAR)+'-'+P_NAME='" & SQLEscape(sColumnData.Trim) & "' OR CAST(P_VALUE AS VARCHAR)='" & SQLEscape(sColumnData.Trim) & "' OR P_NAME='" & SQLEscape(sColumnData.Trim) & "') AND DEALER_ID_FK=" & Val(sLoginId)
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows Then
                        If sdr.Read Then
                            sRetVal = sdr("P_Id_Pk")
                            bIsValid = True
                        End If
                    Else
                        sRetVal = "- Invalid Priority"
                        bIsValid = False
                    End If
                    sdr.Close()
                Case "salesperson"
                    ' The stored employee name is compared with its spaces trimmed, within the
                    ' given store and dealer. The input itself is not trimmed here.
                    sQuery = "SELECT * FROM  EMPLOYEE_DTL WHERE STORE_ID_FK = " & Val(sStoreId) & " AND USER_ID_FK = " & Val(sLoginId) & " AND RTRIM(LTRIM(EMP_NAME)) = '" & SQLEscape(sColumnData) & "'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid Sales Person"
                        bIsValid = False
                    End If
                    sdr.Close()
                Case "item"
                    ' Unlike the upload item check, no manufacturer filter is applied. sLoginId
                    ' goes into the comma-wrapped Dealer_Ids match as text.
                    sQuery = "select Item_Short from item_mst where item_short='" & SQLEscape(sColumnData) & "' and ','+Dealer_Ids+',' LIKE '%," & SQLEscape(sLoginId) & ",%'"
                    sdr = objDataAccess.RunSQLReturnDR(sQuery)
                    If sdr.HasRows Then
                        sRetVal = sColumnData
                        bIsValid = True
                    Else
                        sRetVal = "- Invalid Item"
                        bIsValid = False
                    End If
                    sdr.Close()
                Case "campaign"
                    Dim CampParameter As String() = sColumnData.Split("-")
                    ' Prefixes are case-sensitive here, so only DMC, EMC and EVE are recognised;
                    ' dmc-x falls to the Else.
                    If CampParameter(0) = "DMC" Or CampParameter(0) = "EMC" Or CampParameter(0) = "EVE" Then
                        Dim sCampName As String = If(CampParameter.Length > 1, CampParameter(1), "").Trim
                        If CampParameter(0) = "DMC" Then
                            sQuery = "select CAMP_ORDER_NAME From tbl_DMC_Generation Where Camp_Order_Name = '" & SQLEscape(sCampName) & "' AND Dealer_Id_Fk = " & Val(sLoginId)
                        ElseIf CampParameter(0) = "EMC" Then
                            sQuery = "select CAMP_ORDER_NAME From tbl_EMC_Generation Where Camp_Order_Name = '" & SQLEscape(sCampName) & "' AND Dealer_Id_Fk = " & Val(sLoginId)
                        ElseIf CampParameter(0) = "EVE" Then
                            sQuery = "select CAMP_ORDER_NAME From tbl_Event_Order Where Camp_Order_Name = '" & SQLEscape(sCampName) & "' AND Dealer_Id_Fk = " & Val(sLoginId)
                        End If
                        sdr = objDataAccess.RunSQLReturnDR(sQuery)
                        If sdr.HasRows Then
                            sRetVal = sColumnData
                            bIsValid = True
                        Else
                            ' A missing campaign is still reported as valid, with this fixed text
                            ' in place of the value.
                            sRetVal = "No Campaign Sent"
                            bIsValid = True
                        End If
                        sdr.Close()
                    Else
                        ' An unknown prefix returns the same text but leaves bIsValid as it was.
                        sRetVal = "No Campaign Sent"
                    End If
                Case Else
                    ' Unlisted types pass the data through unchanged.
                    sRetVal = sColumnData
            End Select
        Else
            sRetVal = sColumnData
        End If

        Return sRetVal

    End Function

#End Region

End Class
