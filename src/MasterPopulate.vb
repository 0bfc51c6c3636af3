#Region " Import Directives "
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.Web
Imports System.IO
Imports System.Text.RegularExpressions
#End Region

''' <summary>
''' Fills ASP.NET list controls (DropDownList, ListBox, HtmlSelect) with lookup rows, and also saves
''' an uploaded image. Nearly every populate method follows one sequence: build a SQL string or
''' stored-procedure call, get a forward-only reader or a DataSet from objData, set the value and
''' text fields, DataBind, close the reader, and sometimes insert a prompt item at index 0. Many
''' string arguments pass through the private Sql helpers before they are spliced into SQL. Many
''' methods end in an empty Catch, so on failure the control keeps whatever state it had reached.
''' </summary>
Public Class MasterPopulate

#Region "Veriables"
    ''' <summary>
    ''' Data-access object used by every method of one instance; all queries go through its
    ''' RunSQLReturnDR, RunSQLReturnDS, RunSPReturnDR or RunSPReturnDataSet helpers.
    ''' </summary>
    Private objData As New DataAccess.clsDataAccess
    ''' <summary>
    ''' Used only by UploadImage, which passes the file name through its myTrim both for the
    ''' emptiness test and for the returned value.
    ''' </summary>
    Private objValidation As New DataValidation
#End Region

#Region "Sql_Helpers"

    'returns the value when it is a whole number, otherwise NULL
    Private Function SqlNumber(ByVal pValue As String) As String
        ' The whole trimmed text must be an optional minus sign followed by digits. So ' 42 '
        ' gives '42', while '4.5', '4a', '' and Nothing all give the literal NULL. Under SQL
        ' Server's default ANSI null handling, a column compared with = NULL matches no rows, so a
        ' bad id yields an empty list instead of an SQL error.
        If pValue IsNot Nothing AndAlso Regex.IsMatch(pValue.Trim, "^-?[0-9]+$") Then
            Return pValue.Trim
        End If
        Return "NULL"
    End Function

    'returns the value when it is a comma separated list of whole numbers, otherwise NULL
    Private Function SqlNumberList(ByVal pValue As String) As String
        ' Each item may have spaces around it and its own minus sign, so '1, 2 ,-3' is returned
        ' unchanged, spaces included. An empty item as in '1,,2', a trailing comma or any letter
        ' rejects the whole list. The result goes inside IN (...), and IN (NULL) selects nothing.
        If pValue IsNot Nothing AndAlso Regex.IsMatch(pValue, "^\s*-?[0-9]+\s*(,\s*-?[0-9]+\s*)*$") Then
            Return pValue
        End If
        Return "NULL"
    End Function

    'escapes a value that goes between single quotes
    Private Function SqlText(ByVal pValue As String) As String
        ' Nothing becomes an empty string, so the caller's surrounding quotes still enclose valid
        ' text. Doubling each quote keeps the value inside the literal: it's becomes it''s.
        If pValue Is Nothing Then
            Return ""
        End If
        Return pValue.Replace("'", "''")
    End Function

#End Region

#Region "Population_Methods"

    'TO POPULATE STATE DETAILS
    Public Sub Populate_States(ByVal genericdDropDown As System.Web.UI.WebControls.DropDownList)

        Dim sSQL As String
        Dim dtrState As SqlDataReader

        ' The sorting is done in SQL; the control only mirrors the reader's order.
        sSQL = "SELECT State_Id_Pk, State FROM STATES ORDER BY State"
        dtrState = objData.RunSQLReturnDR(sSQL)

        genericdDropDown.DataTextField = "State"
        genericdDropDown.DataValueField = "State_Id_Pk"

        genericdDropDown.DataSource = dtrState
        ' DataBind reads the forward-only reader through to its end, which is why Close comes
        ' after binding and not before.
        genericdDropDown.DataBind()

        ' The prompt is inserted after DataBind because binding, with the default
        ' AppendDataBoundItems, replaces the item list and would drop a prompt added earlier. This
        ' prompt's value is -1, while several other methods here use 0, so callers must test for
        ' the value that matches the method they used.
        genericdDropDown.Items.Insert(0, New ListItem("-- Select State --", -1))

        dtrState.Close()
        dtrState = Nothing
    End Sub

    Public Sub Populate_State_Regional(ByVal pRegId As String, ByVal pDropDown As DropDownList)
        Try

            Dim sSQL As String
            Dim dtrState As SqlDataReader

            ' pRegId is compared with User_Id_Pk, not with a region id. The subquery reads that
            ' user's Region, and the states whose Region_Id_Fk equals it are kept. A non-numeric
            ' id becomes = NULL, which lists no states.
            sSQL = "SELECT State_Id_Pk, State FROM STATES WHERE Region_Id_Fk IN (SELECT Region FROM USER_DETAIL WHERE User_Id_Pk = " & SqlNumber(pRegId) & ")"
            dtrState = objData.RunSQLReturnDR(sSQL)

            ' With no rows the bind is skipped and earlier items stay in place. The prompt (value
            ' 0) is still inserted above them, so a second call on the same control adds a second
            ' prompt.
            If dtrState.HasRows Then
                pDropDown.DataSource = dtrState
                pDropDown.DataValueField = "State_Id_Pk"
                pDropDown.DataTextField = "State"
                pDropDown.DataBind()
            End If

            dtrState.Close()
            pDropDown.Items.Insert(0, New ListItem("-- Select State --", 0))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_States_WithAbbrivation(ByVal genericdDropDown As System.Web.UI.WebControls.DropDownList)

        Dim sSQL As String
        Dim dtrState As SqlDataReader

        ' The label joins the short code and the name with a hyphen, so state_short 'AB' and state
        ' 'Alpha' give 'AB-Alpha'. The list is sorted by that combined label, which means by short
        ' code first.
        sSQL = "SELECT *,state_short + '-' + state as States FROM STATES order by States"
        dtrState = objData.RunSQLReturnDR(sSQL)

        genericdDropDown.DataTextField = "States"
        genericdDropDown.DataValueField = "State_Id_Pk"

        genericdDropDown.DataSource = dtrState
        genericdDropDown.DataBind()

        ' Here the prompt carries value 0, unlike Populate_States, which uses -1.
        genericdDropDown.Items.Insert(0, New ListItem("-- Select States --", 0))
        dtrState.Close()
        dtrState = Nothing

    End Sub


    Public Sub Populate_Store(ByVal genericdropdown As HtmlSelect, ByVal pDealerId As Integer)
        ' populate the store details
        Dim sSQL As String
        Dim dtrStore As SqlDataReader
        ' DEALER_IDS holds a comma-separated id list, and wrapping it in commas makes LIKE match
        ' whole entries only. For dealer 7, '17,7,27' becomes ',17,7,27,' and contains ',7,', but
        ' '17,27' becomes ',17,27,' and does not. pDealerId is an Integer, so only digits reach
        ' the SQL text.
        sSQL = "SELECT ITEM_SHORT, ITEM_SHORT + ' : ' + ITEM_DESC AS ITEM_DESC FROM ITEM_MST WHERE ISACTIVE = 1 AND ',' + DEALER_IDS + ',' LIKE '%,' + '" & pDealerId & "' + ',%' ORDER BY DISPLAY_ORDER,ITEM_DESC"

        Try
            dtrStore = objData.RunSQLReturnDR(sSQL)
            ' No prompt is added; with no matching items the select keeps whatever options it
            ' already had.
            If dtrStore.HasRows Then
                With genericdropdown
                    .DataSource = dtrStore
                    .DataValueField = "Item_Short"
                    .DataTextField = "Item_Desc"
                    .DataBind()
                End With
            End If
            dtrStore.Close()
        Catch ex As Exception
        Finally
            dtrStore = Nothing
        End Try
    End Sub

    'to populate the year
    Public Sub Populate_year(ByVal genericdropdown As WebControls.DropDownList)

        Dim drTran As SqlDataReader

        Try
            ' Years are listed newest first by Year_Id; Year_Id is the value and Year_Val the
            ' text.
            drTran = objData.RunSQLReturnDR("select Year_Val,Year_Id from YEAR_MST Order By Year_Id desc")

            If drTran.HasRows Then
                genericdropdown.DataSource = drTran
                genericdropdown.DataValueField = "Year_Id"
                genericdropdown.DataTextField = "Year_Val"
                genericdropdown.DataBind()
                drTran.Close()
                ' Selects the item whose text equals the current calendar year. If YEAR_MST has no
                ' such year, FindByText returns Nothing, the assignment throws, and the empty
                ' Catch leaves the list bound with no year chosen by this code.
                genericdropdown.Items.FindByText(Now.Year).Selected = True

            End If

        Catch ex As Exception
        Finally
            drTran = Nothing
        End Try

    End Sub
    ' to populate the month
    Public Sub Populate_Month(ByVal genericdropdown As WebControls.DropDownList)
        Dim drTran As SqlDataReader
        Try
            ' There is no ORDER BY, so months appear in the order the server returns them, and no
            ' prompt is added.
            drTran = objData.RunSQLReturnDR("select Month_Id,Month_Val from MONTH_MST")
            If drTran.HasRows Then
                genericdropdown.DataSource = drTran
                genericdropdown.DataValueField = "Month_Id"
                genericdropdown.DataTextField = "Month_Val"
                genericdropdown.DataBind()
            End If
            drTran.Close()
        Catch ex As Exception
        Finally
            drTran = Nothing
        End Try
    End Sub
    ' DISPLAY ALL THE TITLES

    Public Sub Populate_Titles(ByVal genericdDropDown As System.Web.UI.WebControls.DropDownList)

        Dim sSQL As String
        Dim dtrState As SqlDataReader

        ' Only titles with STATUS = 1 are listed. The prompt here is valued 0, while
        ' Populate_ContactTitle reads the same table, clears first and uses -1.
        sSQL = "SELECT contact_title_id, contact_title FROM CONTACT_TITLE WHERE STATUS = 1  ORDER BY contact_title"
        dtrState = objData.RunSQLReturnDR(sSQL)

        genericdDropDown.DataTextField = "contact_title"
        genericdDropDown.DataValueField = "contact_title_id"

        genericdDropDown.DataSource = dtrState
        genericdDropDown.DataBind()
        dtrState.Close()
        dtrState = Nothing

        genericdDropDown.Items.Insert(0, New ListItem("-- Select Titles --", 0))

    End Sub

    Public Sub populate_Roles(ByVal pDropDown As DropDownList)
        Try
            Dim sSQL As String
            Dim dtrRole As SqlDataReader

            ' Clearing first means that when no active role exists, the list ends up holding only
            ' the prompt and no stale roles.
            pDropDown.Items.Clear()

            sSQL = "SELECT * FROM  ROLE_MST WHERE STATUS = 1 ORDER BY Role"
            dtrRole = objData.RunSQLReturnDR(sSQL)

            If dtrRole.HasRows Then
                pDropDown.DataSource = dtrRole
                pDropDown.DataTextField = "Role"
                pDropDown.DataValueField = "Role_id"
                pDropDown.DataBind()
            End If
            dtrRole.Close()

            ' The prompt's value is the string "-1".
            pDropDown.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Role--", "-1"))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This ListBox version lists every LIST_TYPE_MST row, ids 0 and 1 included, with no prompt;
    ''' the DropDownList overload below leaves those two ids out and adds a prompt.
    ''' </summary>
    Public Sub Populate_ddlContactType(ByVal genericdListBox As ListBox)

        Try

            Dim sSQL As String
            Dim dtrType As SqlDataReader

            sSQL = "SELECT List_Id_PK, List_Value FROM LIST_TYPE_MST"
            dtrType = objData.RunSQLReturnDR(sSQL)

            genericdListBox.DataTextField = "List_Value"
            genericdListBox.DataValueField = "List_Id_PK"

            genericdListBox.DataSource = dtrType
            genericdListBox.DataBind()
            dtrType.Close()
            dtrType = Nothing

        Catch ex As Exception

        End Try

    End Sub

    Public Sub Populate_ddlContactType(ByVal genericdDropDown As DropDownList)

        Try

            Dim sSQL As String
            Dim dtrType As SqlDataReader

            ' Ids 0 and 1 are excluded, so the prompt's value 0 further down cannot clash with a
            ' real row.
            sSQL = "SELECT List_Id_PK, List_Value FROM LIST_TYPE_MST WHERE List_Id_PK NOT IN (0,1)"
            dtrType = objData.RunSQLReturnDR(sSQL)

            genericdDropDown.DataTextField = "List_Value"
            genericdDropDown.DataValueField = "List_Id_PK"

            genericdDropDown.DataSource = dtrType
            genericdDropDown.DataBind()
            dtrType.Close()
            dtrType = Nothing

            genericdDropDown.Items.Insert(0, New ListItem("-- Select Campaign --", 0))

        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_ddlTeleScript(ByVal genericdDropDown As DropDownList)

        Try

            Dim sSQL As String
            Dim dtrScript As SqlDataReader

            ' Only active scripts are listed, ordered by SName, with ScriptId as the value; the
            ' prompt uses 0.
            sSQL = "Select * from CAMPAIGN_SCRIPT_MST  WHERE ISACTIVE=1 ORder by SName"
            dtrScript = objData.RunSQLReturnDR(sSQL)

            genericdDropDown.DataTextField = "SName"
            genericdDropDown.DataValueField = "ScriptId"

            genericdDropDown.DataSource = dtrScript
            genericdDropDown.DataBind()
            dtrScript.Close()
            dtrScript = Nothing

            genericdDropDown.Items.Insert(0, New ListItem("--Select Campaign Script--", 0))
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_ddlCampaign(ByVal genericdDropDown As DropDownList, ByVal pCategory As String, ByVal pDealerId As String, ByVal pLoginId As String)
        Try
            Dim sSQL As String
            Dim dtrCampaign As SqlDataReader
            Dim iUserId As Integer

            ' A caller in the "Telemarketer" category gets campaigns created by its dealer; every
            ' other category uses its own login id.
            If pCategory = "Telemarketer" Then
                ' Assigning the String to an Integer converts it. A non-numeric id throws here and
                ' the empty Catch leaves the list untouched, so only digits ever reach the SQL
                ' text below.
                iUserId = pDealerId
            Else
                iUserId = pLoginId
            End If

            ' DISTINCT removes the repeated id and name pairs that arise because the query reads
            ' from two tables at once.
            sSQL = "SELECT DISTINCT MCAMPAIGN_ID_PK, MCAMPAIGN FROM CAMPAIGN, CAMPAIGN_TELECALLER WHERE USER_CREATED = " & iUserId
            dtrCampaign = objData.RunSQLReturnDR(sSQL)

            genericdDropDown.DataTextField = "MCAMPAIGN"
            genericdDropDown.DataValueField = "MCAMPAIGN_ID_PK"

            genericdDropDown.DataSource = dtrCampaign
            genericdDropDown.DataBind()
            dtrCampaign.Close()
            dtrCampaign = Nothing

            genericdDropDown.Items.Insert(0, New ListItem("-- Select Campaign --", 0))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_ddlSubCampaign(ByVal genericdDropDown As DropDownList, ByVal pCategory As String, ByVal pDealerId As String, ByVal pLoginId As String)
        Try
            Dim sSQL As String
            Dim dtrCampaign As SqlDataReader
            Dim iUserId As Integer

            If pCategory = "Telemarketer" Then
                iUserId = pDealerId
            Else
                iUserId = pLoginId
            End If


            ' Keeps CAMPAIGN_GENERATION rows linked to CAMPAIGN_TELECALLER through Campaign_Id
            ' whose Dealer_Id_Fk equals the chosen id. DISTINCT collapses the repeats caused by
            ' several linked telecaller rows.
            sSQL = "SELECT DISTINCT Campaign_Id, Campaign_List_Name  " & _
                   "FROM CAMPAIGN_GENERATION, CAMPAIGN_TELECALLER  " & _
                   "WHERE(Campaign_Id = CAMPAIGN_ID_FK)  " & _
                   "AND Dealer_Id_Fk = " & iUserId

            dtrCampaign = objData.RunSQLReturnDR(sSQL)

            genericdDropDown.DataTextField = "Campaign_List_Name"
            genericdDropDown.DataValueField = "Campaign_Id"

            genericdDropDown.DataSource = dtrCampaign
            genericdDropDown.DataBind()
            dtrCampaign.Close()
            dtrCampaign = Nothing

            genericdDropDown.Items.Insert(0, New ListItem("-- Select Sub-Campaign --", 0))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_ddlStatus(ByVal genericdDropDown As DropDownList)
        Try
            Dim sSQL As String
            Dim dtrStatus As SqlDataReader

            ' DISTINCT applies to the id and description pair. There is no ORDER BY, and the
            ' prompt below uses the string "0".
            sSQL = "SELECT DISTINCT STAGE_ID_PK, STAGE_DESC FROM STAGE_MST"
            dtrStatus = objData.RunSQLReturnDR(sSQL)

            genericdDropDown.DataTextField = "STAGE_DESC"
            genericdDropDown.DataValueField = "STAGE_ID_PK"

            genericdDropDown.DataSource = dtrStatus
            genericdDropDown.DataBind()
            dtrStatus.Close()
            dtrStatus = Nothing

            genericdDropDown.Items.Insert(0, New ListItem("--Select--", "0"))
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_AnswerType(ByVal genericDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' This is the same query as Populate_FieldSize; the two differ only in the prompt text
            ' and value (0 here, -1 there).
            sSQL = "SELECT answer_id, answer_type FROM ANSWERTYPE_MST"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "answer_id"
                .DataTextField = "answer_type"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("-- Answer type --", 0))
        Catch ex As Exception
        Finally
            ' The Finally clears the variable on every exit path, including when an exception
            ' skips the lines above.
            dtrType = Nothing
        End Try

    End Sub

    Public Sub Populate_Revenue(ByVal genericDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Only active ranges are listed. Revenue() further down reads the same table without
            ' the ISACTIVE filter, clears first and adds no prompt.
            sSQL = "SELECT REVENUE_ID_PK, REVENUE FROM ANNUALRANGE_MST WHERE ISACTIVE = 1 ORDER By REVENUE"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "REVENUE_ID_PK"
                .DataTextField = "REVENUE"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("--Select Size--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try

    End Sub


    Public Sub Populate_Action_Type(ByVal genericDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Action types are sorted by name; the prompt value is 0.
            sSQL = "SELECT Action_Id_Pk, Action_Type FROM Action_Type ORDER BY Action_Type"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "Action_Id_Pk"
                .DataTextField = "Action_Type"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("--Select Action Type--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try

    End Sub

    Public Sub Populate_Hour(ByVal genericDropDown As DropDownList)
        Dim iHour As Integer

        ' Appends twelve items whose text is zero-padded and whose value is not: hour 9 has text
        ' "09" and value "9". Nothing is cleared, so a second call appends another twelve.
        For iHour = 1 To 12
            genericDropDown.Items.Add(New ListItem(String.Format("{0:00}", iHour), iHour))
        Next

    End Sub

    Public Sub Populate_Minute(ByVal genericDropDown As DropDownList)
        Dim iMin As Integer

        ' Items step by five minutes, but the value is the step index, not the minute. The item
        ' showing "35" has value 7 (7 * 5), and the last item is "55" with value 11, so a caller
        ' must multiply the selected value by 5 to get minutes.
        For iMin = 0 To 11
            genericDropDown.Items.Add(New ListItem(String.Format("{0:00}", iMin * 5), iMin))
        Next

    End Sub


    Public Sub Populate_Employee(ByVal genericDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Only employee ranges with STATUS=1 are listed, ordered by their text; the prompt
            ' value is 0.
            sSQL = "SELECT EMPRANGE_ID_PK, EMPLOYEE FROM EMPRANGE_MST WHERE STATUS=1 ORDER BY EMPLOYEE"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "EMPRANGE_ID_PK"
                .DataTextField = "EMPLOYEE"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("-- Select No. of Employees--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try

    End Sub

    Public Sub Populate_FieldSize(ByVal genericDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Same rows as Populate_AnswerType, but with the prompt valued -1.
            sSQL = "SELECT answer_id, answer_type FROM ANSWERTYPE_MST"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "answer_id"
                .DataTextField = "answer_type"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("-- Select Answer type --", -1))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try

    End Sub


    Public Sub Populate_User(ByVal genericDropDown As DropDownList, ByVal user_category As Integer, ByVal approve_by As String)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            sSQL = "Select USER_ID_PK, user_NAME From User_detail"
            sSQL = sSQL & " Left Join USERCATEGORY_MST on (UserCat_id_pk = User_cat_id_fk)"
            ' user_category is shifted up by one before filtering, so category 1 lists users whose
            ' User_cat_id_fk is '2'. approve_by is appended verbatim after "and" and is followed
            ' directly by "order by", so the caller must pass a complete SQL condition that fits
            ' that position.
            sSQL = sSQL & " WHERE User_cat_id_fk = '" & user_category + 1 & "' and  " & approve_by
            sSQL = sSQL & "order by user_NAME"

            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "USER_ID_PK"
                .DataTextField = "User_NAME"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
            genericDropDown.Items.Insert(0, New ListItem("-- Select User --", -1))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try

    End Sub

    Public Sub Populate_User(ByVal genericDropDown As DropDownList, ByVal user_category As Integer)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            sSQL = "Select USER_ID_PK, user_NAME From User_detail"
            sSQL = sSQL & " Left Join USERCATEGORY_MST on (UserCat_id_pk = User_cat_id_fk)"
            ' Same category lookup as the overload above, without the approval condition and
            ' without a prompt.
            sSQL = sSQL & " WHERE User_cat_id_fk = '" & user_category + 1 & "'" & " order by user_NAME"

            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "USER_ID_PK"
                .DataTextField = "User_NAME"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub


    Public Sub Populate_User(ByVal genericDropDown As DropDownList, ByVal user_category As String, ByVal loginid As String)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            sSQL = "Select USER_ID_PK, user_NAME From User_detail"
            sSQL = sSQL & " Left Join USERCATEGORY_MST on (UserCat_id_pk = User_cat_id_fk)"
            ' Categories "13", "14" and "15" all list users of category 2. Any other category
            ' lists category plus one, so "3" lists category 4. A non-numeric category makes CDbl
            ' throw, and the empty Catch leaves the list unbound.
            If (user_category = "13" Or user_category = "14" Or user_category = "15") Then
                sSQL = sSQL & " WHERE User_cat_id_fk = 2"
            Else
                sSQL = sSQL & " WHERE User_cat_id_fk = " & CDbl(user_category) + 1
            End If

            ' The approval column is chosen by the caller's own category, not the listed one.
            ' Category 2 filters on the national approver, 3 on the regional approver and 4 on the
            ' marketing approver, each compared with loginid. Every other category, 13 to 15
            ' included, adds no approval condition.
            If CDbl(user_category) = 2 Then
                sSQL = sSQL & " and Approved_by_national_fk = " & SqlNumber(loginid)
            ElseIf CDbl(user_category) = 3 Then
                sSQL = sSQL & " and Approved_by_regional_fk = " & SqlNumber(loginid)
            ElseIf CDbl(user_category) = 4 Then
                sSQL = sSQL & " and Approved_by_marketing_fk = " & SqlNumber(loginid)
            End If

            sSQL = sSQL & " order by user_NAME"

            dtrType = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "USER_ID_PK"
                .DataTextField = "User_NAME"
                .DataSource = dtrType
                .DataBind()
            End With
            dtrType.Close()
            dtrType = Nothing

        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns the bare file name that was saved. It returns an empty string when the folder is
    ''' missing, the extension is not allowed, or saving fails.
    ''' </summary>
    Public Function UploadImage(ByVal genericInputFile As HtmlInputFile) As String
        Dim resultString As String = ""

        Try
            Dim sWebSiteBasePath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim sPath As String
            ' The folder is the application's base directory followed by the LOGO_PATH app
            ' setting. The file name is joined to it by plain concatenation, so LOGO_PATH must end
            ' with a path separator for the file to be written inside that folder.
            sPath = sWebSiteBasePath & System.Configuration.ConfigurationSettings.AppSettings("LOGO_PATH") ' Path where the image is to be stored

            If Directory.Exists(sPath) Then
                ' GetFileName drops any directory part sent by the client, so only the last
                ' segment of the name is used.
                resultString = Path.GetFileName(genericInputFile.PostedFile.FileName)
                ' only an image is saved, as with the other logo savers
                If Array.IndexOf({".jpeg", ".jpg", ".gif", ".ico", ".bmp"}, Path.GetExtension(resultString).ToLower) < 0 Then resultString = ""
                ' The extension check is case-insensitive through ToLower, so LOGO.JPG passes. A
                ' name without an extension has an empty extension, which is not in the list, so
                ' nothing is saved.
                If objValidation.myTrim(resultString) <> "" Then
                    genericInputFile.PostedFile.SaveAs(sPath & resultString)
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a request with no posted file, yields an empty result, so
            ' callers test for "" to detect it.
            resultString = ""
        End Try

        Return objValidation.myTrim(resultString)
    End Function

    Public Sub Populate_Date(ByVal genericDropDown As DropDownList)
        Try
            Dim iDate As Integer
            ' Adds "1" to "31" as both text and value, whatever the month. Nothing is cleared and
            ' no prompt is added.
            For iDate = 1 To 31
                genericDropDown.Items.Add("" & iDate)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Public Sub Pupulate_Vendor(ByVal DDlist As DropDownList)
        Dim dsVendor As DataSet
        Dim sSQL As String

        ' The vendor name is first and last name joined by a space, with each NULL replaced by '',
        ' so a vendor with only a first name shows that name plus a trailing space. Vendors are
        ' sorted by first name.
        sSQL = "Select vend_id_pk,IsNull(vend_Fname,'') + ' ' + IsNull(vend_Lname,'') AS Name FROM tbl_Vendor_Mst WHERE Is_Active = 1 ORDER BY vend_Fname"
        dsVendor = objData.RunSQLReturnDS(sSQL)

        ' Tables(0) is read directly and there is no Try, so an empty DataSet or a query failure
        ' throws to the caller.
        If dsVendor.Tables(0).Rows.Count > 0 Then
            DDlist.Items.Clear()
            DDlist.DataSource = dsVendor
            DDlist.DataValueField = "vend_id_pk"
            DDlist.DataTextField = "Name"
            DDlist.DataBind()

        End If

        ' The prompt is inserted even when no rows came back; in that case the earlier items are
        ' kept and the prompt goes above them.
        DDlist.Items.Insert(0, New ListItem("-Select Vendor Name-", "0"))

    End Sub

    Public Sub Populate_Industry(ByVal pDDList As ListBox)
        Dim dsIndustry As DataSet
        Dim sSQL As String

        ' Industries are ordered by Display_Order, then by name. In this ListBox version the top
        ' entry is a real "All" item with value 0, not a selection prompt.
        sSQL = "SELECT ISNULL(Industry_Id,'') AS ID,ISNULL(Industry_Type,'') AS Type FROM INDUSTRY_MST WHERE Status = 1 ORDER BY Display_Order,Industry_Type"
        dsIndustry = objData.RunSQLReturnDS(sSQL)

        If dsIndustry.Tables(0).Rows.Count > 0 Then
            pDDList.Items.Clear()
            pDDList.DataSource = dsIndustry
            pDDList.DataValueField = "ID"
            pDDList.DataTextField = "Type"
            pDDList.DataBind()

        End If

        pDDList.Items.Insert(0, New System.Web.UI.WebControls.ListItem("All", "0"))
    End Sub


    Public Sub Populate_Industry(ByVal pDDList As WebControls.DropDownList)
        Dim dsIndustry As DataSet
        Dim sSQL As String

        sSQL = "SELECT ISNULL(Industry_Id,'') AS ID,ISNULL(Industry_Type,'') AS Type FROM INDUSTRY_MST WHERE Status = 1 ORDER BY Display_Order,Industry_Type"
        dsIndustry = objData.RunSQLReturnDS(sSQL)

        If dsIndustry.Tables(0).Rows.Count > 0 Then
            pDDList.Items.Clear()
            pDDList.DataSource = dsIndustry
            pDDList.DataValueField = "ID"
            pDDList.DataTextField = "Type"
            pDDList.DataBind()

        End If

        ' The DropDownList version runs the same query and uses a selection prompt with value 0.
        pDDList.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Industry--", "0"))
    End Sub

    Public Sub Populate_Country(ByVal genericDropDown As DropDownList)
        Dim dtrCountry As SqlDataReader
        Try
            ' Countries are sorted by name; the prompt added after binding uses -1.
            dtrCountry = objData.RunSQLReturnDR("Select Countryid, Country From COUNTRY ORDER BY COUNTRY")
            With genericDropDown
                .DataSource = dtrCountry
                .DataValueField = "Countryid"
                .DataTextField = "Country"
                .DataBind()
            End With
            dtrCountry.Close()
            dtrCountry = Nothing
            genericDropDown.Items.Insert(0, New ListItem("--Select Country--", -1))
        Catch ex As Exception
        End Try
    End Sub


    Public Sub Populate_Region(ByVal genericDropDown As DropDownList)
        Dim sSQL As String, dtrRegion As SqlDataReader
        Try
            ' Regions are sorted by name, with Region_Id as the value; the prompt uses 0.
            sSQL = "SELECT * FROM REGION_MST ORDER BY Region"
            dtrRegion = objData.RunSQLReturnDR(sSQL)

            With genericDropDown
                .DataValueField = "Region_Id"
                .DataTextField = "Region"
                .DataSource = dtrRegion
                .DataBind()
            End With

            dtrRegion.Close()
            dtrRegion = Nothing

            genericDropDown.Items.Insert(0, New ListItem("--Select Region--", 0))
        Catch ex As Exception
        Finally
            dtrRegion = Nothing
        End Try
    End Sub

    Public Sub Populate_WorkingStates(ByVal genericdDropDown As System.Web.UI.WebControls.ListBox, ByVal pUserid As String)
        Dim sSQL As String, dtrStatesMst As SqlDataReader

        ' Uses the same region lookup as Populate_State_Regional: the states in the region
        ' recorded on the given user. They are labelled "short-name", sorted by that label, and
        ' shown in a ListBox with no prompt. There is no Try, so failures reach the caller.
        sSQL = "SELECT *,state_short + '-' + state as States FROM STATES where region_id_fk in ( select Region from USER_DETAIL where User_id_pk = " & SqlNumber(pUserid) & ") ORDER BY States"
        dtrStatesMst = objData.RunSQLReturnDR(sSQL)

        genericdDropDown.DataTextField = "States"
        genericdDropDown.DataValueField = "State_Id_Pk"

        genericdDropDown.DataSource = dtrStatesMst
        genericdDropDown.DataBind()

        dtrStatesMst.Close()
        dtrStatesMst = Nothing

    End Sub

    Public Sub Populate_Member(ByVal pWhomCatId As String, ByVal pForWhomCatId As String, ByVal pUserId As String, ByVal pDropDown As DropDownList)
        Dim sSQL As String, dtrMember As SqlDataReader
        ' Lists users of category pWhomCatId. The list is narrowed to users whose national
        ' approver is pUserId only when pForWhomCatId is exactly "2"; any other value adds no
        ' filter. There is no Try, no clearing and no prompt.
        sSQL = "SELECT * FROM USER_DETAIL WHERE User_Cat_Id_Fk = " & SqlNumber(pWhomCatId) & ""
        If (pForWhomCatId <> "") Then
            If (pForWhomCatId = "2") Then
                sSQL = sSQL & " AND Approved_By_National_Fk = " & SqlNumber(pUserId)
            End If
        End If

        dtrMember = objData.RunSQLReturnDR(sSQL)
        pDropDown.DataTextField = "User_Name"
        pDropDown.DataValueField = "User_Id_pk"
        pDropDown.DataSource = dtrMember
        pDropDown.DataBind()
        dtrMember.Close()
        dtrMember = Nothing
    End Sub
    Public Sub Dealer_Level(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrLevel As SqlDataReader
        Try
            ' Active levels are sorted by name and cleared before binding. With no prompt, the
            ' first real level is the one shown selected.
            sSQL = "SELECT * FROM DEALERLEVEL_MST WHERE ISACTIVE = 1 ORDER BY Dealer_Level"
            dtrLevel = objData.RunSQLReturnDR(sSQL)

            With pDropDown
                .Items.Clear()
                .DataValueField = "Dealer_Level_id_pk"
                .DataTextField = "Dealer_Level"
                .DataSource = dtrLevel
                .DataBind()
            End With

            dtrLevel.Close()
            dtrLevel = Nothing
        Catch ex As Exception
        Finally
            dtrLevel = Nothing
        End Try
    End Sub

    Public Sub Dealer_Type(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Same pattern as Dealer_Level, for active dealer types.
            sSQL = "SELECT * FROM DEALERTYPE_MST WHERE ISACTIVE = 1 ORDER BY Dealer_Type"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With pDropDown
                .Items.Clear()
                .DataValueField = "Dealer_Type_Id"
                .DataTextField = "Dealer_Type"
                .DataSource = dtrType
                .DataBind()
            End With

            dtrType.Close()
            dtrType = Nothing
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub User(ByVal pCategoryIdTo As String, ByVal pCategoryIdFrom As String, ByVal pUserId As String, ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrUser As SqlDataReader
        Try
            ' Lists users of category pCategoryIdTo as Id and Name pairs, with ISNULL turning a
            ' missing id into 0 and a missing name into ''.
            sSQL = "SELECT ISNULL(User_Id_Pk,0) AS Id, ISNULL(User_Name,'') AS Name FROM USER_DETAIL WHERE User_Cat_Id_Fk = " & SqlNumber(pCategoryIdTo)
            If (pCategoryIdFrom <> "" Or pCategoryIdFrom <> "0") Then
                ' pCategoryIdFrom chooses the narrowing column, each compared with pUserId: "2"
                ' uses the national approver, "3" the regional approver and "16" the user's
                ' REGION. Any other value leaves the list unnarrowed.
                If (pCategoryIdFrom = "2") Then
                    sSQL = sSQL & " AND Approved_By_National_Fk = " & SqlNumber(pUserId)
                ElseIf (pCategoryIdFrom = "3") Then
                    sSQL = sSQL & " AND Approved_By_Regional_Fk = " & SqlNumber(pUserId)
                ElseIf (pCategoryIdFrom = "16") Then
                    sSQL = sSQL & " AND REGION = " & SqlNumber(pUserId)
                End If
            End If
            ' ORDER BY uses the Name alias defined in the select list.
            sSQL = sSQL & " ORDER BY Name"
            dtrUser = objData.RunSQLReturnDR(sSQL)
            With pDropDown
                .Items.Clear()
                .DataValueField = "Id"
                .DataTextField = "Name"
                .DataSource = dtrUser
                .DataBind()
            End With

            dtrUser.Close()
            dtrUser = Nothing
        Catch ex As Exception
        Finally
            dtrUser = Nothing
        End Try
    End Sub


    Public Sub Source(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' ISNULL maps a missing id to 0 and a missing name to ''. The list is cleared first
            ' and gets no prompt.
            sSQL = "SELECT ISNULL(SOURCE_ID,0) AS ID, ISNULL(SOURCE,'') AS Source FROM SOURCE_MST WHERE STATUS = 1 ORDER BY Source"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With pDropDown
                .Items.Clear()
                .DataValueField = "ID"
                .DataTextField = "Source"
                .DataSource = dtrType
                .DataBind()
            End With

            dtrType.Close()
            dtrType = Nothing
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Industry_Type(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Same rows and order as Populate_Industry, but read through a reader, cleared first
            ' and without a prompt or "All" item.
            sSQL = "SELECT ISNULL(INDUSTRY_ID,0) AS ID, ISNULL(INDUSTRY_TYPE,'') AS Type FROM INDUSTRY_MST WHERE STATUS = 1 ORDER BY Display_Order,Industry_Type"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With pDropDown
                .Items.Clear()
                .DataValueField = "ID"
                .DataTextField = "Type"
                .DataSource = dtrType
                .DataBind()
            End With

            dtrType.Close()
            dtrType = Nothing
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Revenue(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Unlike Populate_Revenue, inactive ranges are included here.
            sSQL = "SELECT ISNULL(REVENUE_ID_PK,0) AS ID, ISNULL(REVENUE,'') AS Revenue FROM ANNUALRANGE_MST ORDER BY REVENUE"
            dtrType = objData.RunSQLReturnDR(sSQL)

            With pDropDown
                .Items.Clear()
                .DataValueField = "ID"
                .DataTextField = "Revenue"
                .DataSource = dtrType
                .DataBind()
            End With

            dtrType.Close()
            dtrType = Nothing
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Working_States(ByVal pDropDown As DropDownList, ByVal pAccountManagerId As String)
        Dim sSQL As String
        Dim dtrState As SqlDataReader
        Dim sStates As String = ""
        Try
            pDropDown.Items.Clear()
            ' WorkingState on the user row holds that user's state ids as one comma-separated
            ' string; only the first row read is used.
            sSQL = "SELECT WorkingState FROM USER_DETAIL WHERE User_Id_Pk = " & SqlNumber(pAccountManagerId)
            dtrState = objData.RunSQLReturnDR(sSQL)
            If dtrState.HasRows = True Then
                If dtrState.Read = True Then
                    sStates = dtrState("WorkingState")
                End If
            End If
            dtrState.Close()
            ' With no user row or an empty value, the list stays cleared and the second query is
            ' skipped. Otherwise the string goes into IN (...): "3,7,12" selects those three
            ' states, while text that fails SqlNumberList, such as "3;7", gives IN (NULL) and an
            ' empty list.
            If sStates <> "" Then
                ' The label here puts spaces around the hyphen ("AB - Alpha"), unlike the
                ' "AB-Alpha" labels of the other state lists.
                sSQL = "SELECT * , State_Short + ' - ' + State AS States FROM STATES WHERE State_Id_Pk IN (" & SqlNumberList(sStates) & ")"
                dtrState = objData.RunSQLReturnDR(sSQL)
                With pDropDown
                    .DataValueField = "State_Id_Pk"
                    .DataTextField = "States"
                    .DataSource = dtrState
                    .DataBind()
                End With
                dtrState.Close()
            End If
            dtrState = Nothing
        Catch ex As Exception
        Finally
            dtrState = Nothing
        End Try
    End Sub

    Public Sub Sic_Code(ByVal pListBox As ListBox, ByVal pCodeIds As String)
        Dim sSQL As String
        Dim dtrCode As SqlDataReader
        Try
            ' Lists the codes whose Sic_Code_Id_Fk is in pCodeIds, so "4,9" lists the children of
            ' 4 and 9. An empty or malformed list returns no rows, and the box is then cleared and
            ' left empty.
            sSQL = "SELECT ISNULL(Sic_Code_Id,0) AS ID, ISNULL(Sic_Code,'') AS Code FROM Sic_Code_Mst WHERE Sic_Code_Id_Fk IN (" & SqlNumberList(pCodeIds) & ")"
            dtrCode = objData.RunSQLReturnDR(sSQL)

            With pListBox
                .Items.Clear()
                .DataValueField = "ID"
                .DataTextField = "Code"
                .DataSource = dtrCode
                .DataBind()
            End With

            dtrCode.Close()
            dtrCode = Nothing
        Catch ex As Exception
        Finally
            dtrCode = Nothing
        End Try
    End Sub

    Public Sub Sic_Code(ByVal pListBox As ListBox, ByVal status As Boolean)
        Dim strSQL As String
        Dim dtrSICCode As SqlDataReader
        Try

            ' Concatenating a Boolean produces the text True or False, so the literal sent inside
            ' the quotes is 'True' or 'False'.
            strSQL = "SELECT * FROM SIC_CODE_MST WHERE STATUS = '" & status & "'"
            dtrSICCode = objData.RunSQLReturnDR(strSQL)
            ' With no matching codes the bind is skipped and the box keeps its earlier items.
            If dtrSICCode.HasRows Then
                pListBox.DataSource = dtrSICCode
                pListBox.DataTextField = "SIC_Code"
                pListBox.DataValueField = "SIC_Code_id"
                pListBox.DataBind()
            End If
            dtrSICCode.Close()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub populate_Employee_Type(ByVal genericDropDown As DropDownList)
        Dim dtrEmp As SqlDataReader
        Try
            ' Lists categories whose UserCat_Type is 1, except the one described exactly as
            ' 'Dealer/Owner', with no prompt.
            dtrEmp = objData.RunSQLReturnDR("select UserCat_id_pk, UserCat_Desc  from USERCATEGORY_MST where UserCat_Type=1 AND NOT UserCat_Desc='Dealer/Owner'")
            With genericDropDown
                .DataSource = dtrEmp
                .DataValueField = "UserCat_id_pk"
                .DataTextField = "UserCat_Desc"
                .DataBind()
            End With
            dtrEmp.Close()
        Catch ex As Exception
        Finally
            dtrEmp = Nothing
        End Try
    End Sub

    Public Sub Populate_PCSERVER(ByVal pDropDown As DropDownList, ByVal pDefault As String, ByVal stype As String)
        Dim iFrom As Integer
        Dim iTo As Integer
        Dim iInterval As Integer
        Dim sstr As String
        Dim sPCType As String = Nothing
        Dim dtr As SqlDataReader
        Try
            ' stype selects the PC_COUNT_MST row type and replaces pDefault: "Desktop" maps to
            ' "Mobiles", "Laptop" to "Portables" and "Server" to "Sites". For any other stype,
            ' sPCType stays Nothing, the Trim below throws, and the Catch skips everything, so the
            ' caller's pDefault never appears.
            If (stype = "Desktop") Then
                sPCType = "Mobiles"
                pDefault = "Select no of Mobiles."
            ElseIf (stype = "Laptop") Then
                sPCType = "Portables"
                pDefault = "Select no of Portables."
            ElseIf (stype = "Server") Then
                sPCType = "Sites"
                pDefault = "Select no of Site."
            End If
            sstr = "SELECT PC_Initial,PC_Final,PC_Interval FROM PC_COUNT_MST WHERE TYPE= '" + sPCType.Trim + "'"
            dtr = objData.RunSQLReturnDR(sstr)
            If (dtr.HasRows) Then
                ' Only the first matching row is used.
                dtr.Read()
                iFrom = dtr("PC_Initial")
                iTo = dtr("PC_Final")
                iInterval = dtr("PC_Interval")
                ' Adds counts from PC_Initial up to and including PC_Final in steps of
                ' PC_Interval, so 5, 20 and 5 give 5, 10, 15, 20, each used as both text and
                ' value. The loop depends on PC_Interval being positive to move iFrom past iTo.
                While iFrom <= iTo
                    pDropDown.Items.Add(iFrom.ToString)
                    iFrom = iFrom + iInterval
                End While
            End If
            dtr.Close()
            ' The prompt is inserted even when no row was found; nothing is cleared first, so
            ' earlier items remain below it.
            pDropDown.Items.Insert(0, New ListItem(pDefault, 0))
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_Company_List(ByVal drpCompany As DropDownList)
        Dim dtr As SqlDataReader
        Dim sSQL As String
        Try
            ' Lists companies that are both active and validated, sorted by name, with no prompt.
            sSQL = "SELECT CONSUMER_ID_PK,CMP_NAME FROM CONSUMER_DETAIL WHERE Is_Active = 1 AND IS_VALIDATED = 1 ORDER BY CMP_NAME"
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows Then
                With drpCompany
                    .DataSource = dtr
                    .DataValueField = "CONSUMER_ID_PK"
                    .DataTextField = "CMP_NAME"
                    .DataBind()
                End With
            End If
            dtr.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_LocationID(ByVal drpLocationID As DropDownList, ByVal sDelalerID As String, ByVal sLoginID As String)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try
            ' Each label is the given dealer id (quotes doubled by SqlText), then Dealer_Storeid
            ' left-padded with zeros to six characters, a hyphen and the store name: "D1", "45"
            ' and "North" give "D1000045-North". SQL Server's REPLICATE returns NULL for a
            ' negative count, so a store id longer than six characters yields a NULL label. This
            ' overload does not filter on isActive.
            sSQL = "Select Store_Id_Pk, '" & SqlText(sDelalerID) & "'+Replicate(0,6-len(Dealer_Storeid))+Dealer_Storeid+'-'+isnull(Store_Name,'') as Dealer_Storeid from STORE_DTL Where user_Id_Fk = " & SqlNumber(sLoginID)
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows = True Then
                drpLocationID.DataSource = dtr
                drpLocationID.DataValueField = "Store_Id_Pk"
                drpLocationID.DataTextField = "Dealer_StoreId"
                drpLocationID.DataBind()
            End If
            dtr.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_LocationID(ByVal drpLocationID As DropDownList, ByVal sLoginID As String)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try
            ' This overload takes the dealer id from the joined USER_DETAIL row, lists only active
            ' stores, and binds the label itself as the value instead of Store_id_pk.
            sSQL = "select Store_id_pk, dealer_id+''+Replicate(0,6-len(Dealer_Storeid))+Dealer_Storeid+'-'+isnull(Store_Name,'') as Dealer_Storeid from STORE_DTL, USER_DETAIL " & _
                    "where STORE_DTL.isActive=1 " & _
                    "and user_id_fk=user_id_pk " & _
                    "and user_id_fk =" & SqlNumber(sLoginID)
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows = True Then
                drpLocationID.DataSource = dtr
                drpLocationID.DataValueField = "Dealer_Storeid"
                drpLocationID.DataTextField = "Dealer_StoreId"
                drpLocationID.DataBind()
            End If
            dtr.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Populate_LocationIdTran(ByVal drpLocationID As DropDownList, ByVal sLoginID As String)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try
            ' Same query as the two-argument Populate_LocationID, but Store_id_pk is the value and
            ' a prompt with -1 is added.
            sSQL = "select Store_id_pk, dealer_id+''+Replicate(0,6-len(Dealer_Storeid))+Dealer_Storeid+'-'+isnull(Store_Name,'') as Dealer_Storeid from STORE_DTL, USER_DETAIL " & _
                    "where STORE_DTL.isActive=1 " & _
                    "and user_id_fk=user_id_pk " & _
                    "and user_id_fk =" & SqlNumber(sLoginID)
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows = True Then
                drpLocationID.DataSource = dtr
                drpLocationID.DataValueField = "Store_id_pk"
                drpLocationID.DataTextField = "Dealer_StoreId"
                drpLocationID.DataBind()
            End If
            dtr.Close()
            drpLocationID.Items.Insert(0, New ListItem("--Select LocationID--", -1))
        Catch ex As Exception
        End Try
    End Sub



    Public Sub Populate_DealerStoreID(ByVal drpLocationID As DropDownList, ByVal sDelalerID As String, ByVal sLoginID As String)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try
            ' Lists the stores linked to employee sLoginID through Employee_Dtl.Store_id_fk. The
            ' labels are built like those of Populate_LocationID, using the dealer id passed in,
            ' and the label also serves as the value.
            sSQL = "Select Store_id_fk,'" & SqlText(sDelalerID) & "'+''+Replicate(0,6-len(Dealer_Storeid))+Dealer_Storeid+'-'+isnull(Store_Name,'') as Dealer_Storeid from Store_Dtl,Employee_Dtl where Store_id_fk=Store_id_pk and Emp_id_pk=" & SqlNumber(sLoginID)
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows = True Then
                drpLocationID.DataSource = dtr
                drpLocationID.DataValueField = "Dealer_Storeid"
                drpLocationID.DataTextField = "Dealer_StoreId"
                drpLocationID.DataBind()
            End If
            dtr.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_ContactTitle(ByVal drpTitle As DropDownList)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try
            drpTitle.Items.Clear()
            ' Same table as Populate_Titles, but the list is cleared first and the prompt carries
            ' "-1".
            sSQL = "SELECT * FROM  CONTACT_TITLE WHERE STATUS = 1 ORDER BY CONTACT_TITLE"
            dtr = objData.RunSQLReturnDR(sSQL)
            If dtr.HasRows Then
                drpTitle.DataSource = dtr
                drpTitle.DataTextField = "Contact_Title"
                drpTitle.DataValueField = "Contact_Title_id"
                drpTitle.DataBind()
            End If
            dtr.Close()
            drpTitle.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Title--", "-1"))
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Populate_ConsumerLocation(ByVal drpLocation As DropDownList, ByVal sConsumerID As String)
        Dim sSQL As String
        Dim dtSource As SqlDataReader
        Try
            ' Locations of one consumer, sorted by name, with a missing name shown as ''.
            sSQL = "SELECT LOCATION_ID_PK, ISNULL(LOCATION_NAME, '') AS LOCATION_NAME FROM  CONSUMER_LOCATION WHERE CONSUMER_ID_FK = " & SqlNumber(sConsumerID) & " ORDER BY LOCATION_NAME"
            dtSource = objData.RunSQLReturnDR(sSQL)

            If dtSource.HasRows Then
                drpLocation.DataSource = dtSource
                drpLocation.DataTextField = "LOCATION_NAME"
                drpLocation.DataValueField = "LOCATION_ID_PK"
                drpLocation.DataBind()
                ' The prompt is added only when rows exist, so an empty result leaves the list
                ' exactly as it was.
                drpLocation.Items.Insert(0, New ListItem("--Select Location--", -1))
            End If
            dtSource.Close()
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_ConsumerLocationWithID(ByVal drpLocation As DropDownList, ByVal sConsumerID As String)
        Dim sSQL As String
        Dim dtSource As SqlDataReader
        Try
            ' The label is the id, a space and the name, so 17 and 'Front Desk' give "17 Front
            ' Desk". With a NULL name, the whole label is NULL under SQL Server's default null
            ' concatenation. This query has no ORDER BY.
            sSQL = "select LOCATION_ID_PK, (convert(varchar(10),LOCATION_ID_PK) + ' ' + LOCATION_NAME) Location_name from  CONSUMER_LOCATION WHERE CONSUMER_ID_FK = " & SqlNumber(sConsumerID)
            dtSource = objData.RunSQLReturnDR(sSQL)

            If dtSource.HasRows Then
                drpLocation.DataSource = dtSource
                drpLocation.DataTextField = "LOCATION_NAME"
                drpLocation.DataValueField = "LOCATION_ID_PK"
                drpLocation.DataBind()
                drpLocation.Items.Insert(0, New ListItem("--Select Location--", -1))
            End If
            dtSource.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Populate_DealerID(ByVal drpGeneric As DropDownList)
        Dim sSQL As String
        Dim dtr As SqlDataReader
        Try

            ' Dealer ids of category-5 users serve as both value and text. Populate_Dealer_Id
            ' below shows the same ids but binds User_Id_Pk as the value.
            sSQL = "Select Dealer_id from USER_DETAIL WHERE User_Cat_Id_Fk = 5 and Dealer_id is not null"
            dtr = objData.RunSQLReturnDR(sSQL)

            If dtr.HasRows Then
                drpGeneric.DataSource = dtr
                drpGeneric.DataTextField = "Dealer_id"
                drpGeneric.DataValueField = "Dealer_id"
                drpGeneric.DataBind()
                ' The prompt appears only when at least one dealer exists.
                drpGeneric.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select PartnerId--", "-1"))
            End If
            dtr.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_Dealer_Id(ByVal drpGeneric As DropDownList)
        Dim strSQL As String, dtrDealer As SqlDataReader
        Try

            strSQL = "Select User_Id_Pk,Dealer_id from USER_DETAIL WHERE User_Cat_Id_Fk = 5 and Dealer_id is not null"
            dtrDealer = objData.RunSQLReturnDR(strSQL)

            If dtrDealer.HasRows Then
                drpGeneric.DataSource = dtrDealer
                drpGeneric.DataTextField = "Dealer_id"
                drpGeneric.DataValueField = "User_Id_Pk"
                drpGeneric.DataBind()
                drpGeneric.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select PartnerId--", "-1"))
            End If
            dtrDealer.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_Category(ByVal pDropDown As DropDownList, ByVal pCategoryList As String)
        Dim dtrCategory As SqlDataReader
        Dim sSQL As String

        ' Lists the categories named in pCategoryList, such as "2,3,4", in ascending id order with
        ' no prompt. A malformed list returns no rows, and the control keeps its items.
        sSQL = " SELECT ISNULL(USERCAT_ID_PK,0) AS USER_CAT_ID, ISNULL(USERCAT_DESC,'') AS CATEGORY " & _
                        "FROM USERCATEGORY_MST WHERE USERCAT_ID_PK IN(" & SqlNumberList(pCategoryList) & ") ORDER BY USERCAT_ID_PK ASC"

        Try
            dtrCategory = objData.RunSQLReturnDR(sSQL)
            If dtrCategory.HasRows Then
                With pDropDown
                    .DataSource = dtrCategory
                    .DataValueField = "USER_CAT_ID"
                    .DataTextField = "CATEGORY"
                    .DataBind()
                End With
            End If
            dtrCategory.Close()
        Catch ex As Exception
        Finally
            dtrCategory = Nothing
        End Try
    End Sub
    Public Sub Populate_ItemAbb(ByVal drpItemAbb As DropDownList)
        Dim dtrItemAbb As SqlDataReader
        Dim strSQL As String
        ' Lists every item, active or not, in display order.
        strSQL = "SELECT ITEM_ID,ITEM_SHORT FROM ITEM_MST ORDER BY DISPLAY_ORDER,ITEM_DESC"

        ' The query runs before the Try, so a database failure here reaches the caller, while
        ' failures after it are swallowed.
        dtrItemAbb = objData.RunSQLReturnDR(strSQL)
        Try
            If dtrItemAbb.HasRows Then
                With drpItemAbb
                    .DataSource = dtrItemAbb
                    .DataValueField = "ITEM_ID"
                    .DataTextField = "ITEM_SHORT"
                    .DataBind()
                End With
            End If
            dtrItemAbb.Close()
            drpItemAbb.Items.Insert(0, New System.Web.UI.WebControls.ListItem("---Select Item ---", -1))
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Service_Type(ByVal pServiceType As DropDownList)
        Dim dtrType As SqlDataReader
        Dim sSQL As String
        Try
            pServiceType.Items.Clear()
            ' Only services 1 to 6 are offered, sorted by name; the list is cleared first and the
            ' prompt uses -1.
            sSQL = "SELECT ISNULL(SER_ID_PK,0) AS SER_ID_PK, ISNULL(SER_NAME,'') AS SER_NAME FROM TBL_SERVICE WHERE SER_ID_PK IN (1,2,3,4,5,6) ORDER BY SER_NAME"

            dtrType = objData.RunSQLReturnDR(sSQL)
            If dtrType.HasRows Then
                With pServiceType
                    .DataSource = dtrType
                    .DataValueField = "SER_ID_PK"
                    .DataTextField = "SER_NAME"
                    .DataBind()
                End With
            End If
            dtrType.Close()
            dtrType = Nothing
            pServiceType.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Service--", -1))

        Catch ex As Exception
        End Try
    End Sub

    Public Sub Service_Type_Name(ByVal pServiceId As String, ByVal pServiceTypeName As DropDownList)
        Dim sTableName As String
        Dim sSQL As String
        Dim dtrType As SqlDataReader

        pServiceTypeName.Items.Clear()
        ' Service "9" reads its types from TBL_ST_TYPE and every other service from
        ' TBL_SERVICE_TYPE. The table name is always one of these two fixed strings, and both
        ' queries filter by STATUS = 1 and the service id.
        If pServiceId = "9" Then
            sTableName = "TBL_ST_TYPE"
        Else
            sTableName = "TBL_SERVICE_TYPE"
        End If

        Try
            sSQL = "SELECT ISNULL(TYPE_ID_PK,0) AS TYPE_ID, ISNULL(TYPE_NAME,'') AS TYPE_NAME FROM " & sTableName & " WHERE STATUS = 1 AND SER_ID_FK = " & SqlNumber(pServiceId) & " ORDER BY TYPE_NAME"

            dtrType = objData.RunSQLReturnDR(sSQL)
            If dtrType.HasRows Then
                With pServiceTypeName
                    .DataSource = dtrType
                    .DataValueField = "TYPE_ID"
                    .DataTextField = "TYPE_NAME"
                    .DataBind()
                End With
            End If
            dtrType.Close()
            dtrType = Nothing
            ' The prompt is inserted even when no types matched, so the list then holds only the
            ' prompt.
            pServiceTypeName.Items.Insert(0, New ListItem("--Select Type--", -1))

        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_DealerCategory(ByVal pListBox As ListBox)
        Dim sSQL As String
        Dim dtrCategory As SqlDataReader
        Try
            sSQL = "SELECT Dealer_Type_id,Dealer_Type FROM DEALERTYPE_MST Where IsActive='1' ORDER BY Dealer_Type "
            dtrCategory = objData.RunSQLReturnDR(sSQL)

            If dtrCategory.HasRows Then
                With pListBox
                    .DataTextField = "Dealer_Type"
                    .DataValueField = "Dealer_Type_id"
                    .DataSource = dtrCategory
                    .DataBind()
                End With
            End If
            ' The ListBox gains a real "Private" entry with value 0 above the bound categories,
            ' inserted even when no category is active. The DropDownList overload adds a prompt
            ' valued -1 instead.
            pListBox.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Private", 0))
            dtrCategory.Close()
            dtrCategory = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_DealerCategory(ByVal pDrpList As DropDownList)
        Dim sSQL As String
        Dim dtrCategory As SqlDataReader
        Try
            sSQL = "SELECT Dealer_Type_id,Dealer_Type FROM DEALERTYPE_MST Where IsActive='1' ORDER BY Dealer_Type "
            dtrCategory = objData.RunSQLReturnDR(sSQL)

            If dtrCategory.HasRows Then
                With pDrpList
                    .DataTextField = "Dealer_Type"
                    .DataValueField = "Dealer_Type_id"
                    .DataSource = dtrCategory
                    .DataBind()
                End With
            End If
            pDrpList.Items.Insert(0, New System.Web.UI.WebControls.ListItem("-- Select Partner Category --", -1))
            dtrCategory.Close()
            dtrCategory = Nothing
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_DealerName(ByVal pListBox As ListBox, ByVal sCategoryID As String, Optional ByVal sFrom As String = "")
        Dim sSQL As String
        Dim dtrDealer As SqlDataReader
        Try
            ' The body is skipped only when sCategoryID is Nothing. An empty string still runs the
            ' query, where SqlNumberList turns it into IN (NULL) and no dealers are listed. Listed
            ' dealers are category-5 users with status_id_fk 2 whose type is in the list, labelled
            ' "type--dealer id--name".
            If sCategoryID <> "" Or sCategoryID Is Nothing = False Then
                sSQL = "Select User_id_pk, Dealer_Type+'--'+Dealer_id +'--'+ User_Name AS Dealer from user_detail UD ,DEALERTYPE_MST DT where user_cat_id_fk=5 and status_id_fk=2 AND DT.Dealer_Type_id =UD.Dealer_type_fk  AND DT.Dealer_Type_id in(" & SqlNumberList(sCategoryID) & ") ORDER BY Dealer_Type"
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                If dtrDealer.HasRows Then
                    With pListBox
                        .DataTextField = "Dealer"
                        .DataValueField = "User_id_pk"
                        .DataSource = dtrDealer
                        .DataBind()
                    End With
                End If
                ' A "-- Select All --" entry with value 0 is added only when sFrom is "item" in
                ' any case; the default of "" skips it.
                If sFrom.ToLower = "item" Then
                    pListBox.Items.Insert(0, New System.Web.UI.WebControls.ListItem("-- Select All --", 0))
                End If
                dtrDealer.Close()
                dtrDealer = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Sub Populate_DealerName(ByVal pDropdown As DropDownList, ByVal sCategoryID As String)
        Dim sSQL As String
        Dim dtrDealer As SqlDataReader
        Try
            If sCategoryID <> "" Or sCategoryID Is Nothing = False Then
                sSQL = "Select User_id_pk, Dealer_Type+'--'+Dealer_id +'--'+ User_Name AS Dealer from user_detail UD ,DEALERTYPE_MST DT where user_cat_id_fk=5 and status_id_fk=2 AND DT.Dealer_Type_id =UD.Dealer_type_fk  AND DT.Dealer_Type_id in(" & SqlNumberList(sCategoryID) & ") ORDER BY Dealer_Type"
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                If dtrDealer.HasRows Then
                    With pDropdown
                        .DataTextField = "Dealer"
                        .DataValueField = "User_id_pk"
                        .DataSource = dtrDealer
                        .DataBind()
                    End With
                End If
                ' The DropDownList version always adds a prompt valued -1 once the query has run,
                ' even with no dealers.
                pDropdown.Items.Insert(0, New System.Web.UI.WebControls.ListItem("-- Select Partner Name --", -1))
                dtrDealer.Close()
                dtrDealer = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Populate_PromoDealerCategory(ByVal pListBox As ListBox, ByVal sTypeID As String)
        Dim sSQL As String
        Dim sCategories As String
        Dim dtrCategory As SqlDataReader
        Try
            sSQL = "Select Dealer_Category_ids from tbl_Service_type where type_id_pk=" & SqlNumber(sTypeID)

            dtrCategory = objData.RunSQLReturnDR(sSQL)
            ' Each row's comma-separated Dealer_Category_ids is appended with a trailing comma, so
            ' rows "1,2" and "5" build "1,2,5,". sCategories starts as Nothing, which VB's &
            ' treats as an empty string.
            While dtrCategory.Read
                sCategories = sCategories & dtrCategory("Dealer_Category_ids") & ","
            End While
            dtrCategory.Close()
            ' Drops the final comma, giving "1,2,5". If no row was read, sCategories is still
            ' Nothing, Substring throws, and the Catch leaves the list box unbound.
            sCategories = sCategories.Substring(0, sCategories.Length - 1)
            ' An empty id string on any row leaves adjacent commas such as "1,,5", which
            ' SqlNumberList rejects as a whole, so nothing is listed in that case.
            sSQL = "SELECT Dealer_Type_id,Dealer_Type FROM DEALERTYPE_MST Where Dealer_type_id in (" & SqlNumberList(sCategories) & ") ORDER BY Dealer_Type "
            dtrCategory = objData.RunSQLReturnDR(sSQL)
            If dtrCategory.HasRows Then
                With pListBox
                    .DataTextField = "Dealer_Type"
                    .DataValueField = "Dealer_Type_id"
                    .DataSource = dtrCategory
                    .DataBind()
                End With
            End If

            dtrCategory.Close()
            dtrCategory = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Populate_PromoDealerCategory(ByVal pListBox As ListBox, ByVal sTypeID As String, ByVal sServiceID As String)
        Dim sSQL As String
        Dim sCategories As String
        Dim dtrCategory As SqlDataReader
        Try
            ' Also narrows by service id and excludes rows whose id list is NULL or empty, so the
            ' joined string has no empty items.
            sSQL = "select Dealer_Category_ids from tbl_Service_Type Where SER_Id_Fk=" & SqlNumber(sServiceID) & " AND type_id_pk=" & SqlNumber(sTypeID) & " AND Dealer_Category_ids IS NOT NULL AND Dealer_Category_ids!=''"
            dtrCategory = objData.RunSQLReturnDR(sSQL)
            While dtrCategory.Read
                sCategories = sCategories & dtrCategory("Dealer_Category_ids") & ","
            End While
            dtrCategory.Close()
            sCategories = sCategories.Substring(0, sCategories.Length - 1)

            sSQL = "SELECT Dealer_Type_id,Dealer_Type FROM DEALERTYPE_MST Where Dealer_type_id in (" & SqlNumberList(sCategories) & ") ORDER BY Dealer_Type "
            dtrCategory = objData.RunSQLReturnDR(sSQL)
            If dtrCategory.HasRows Then
                With pListBox
                    .DataTextField = "Dealer_Type"
                    .DataValueField = "Dealer_Type_id"
                    .DataSource = dtrCategory
                    .DataBind()
                End With
            End If
            dtrCategory.Close()
            dtrCategory = Nothing
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Populate_PromoDealerName(ByVal pListBox As ListBox, ByVal sCategoryID As String, ByVal sTypeID As String)
        Dim sSQL As String
        Dim sDealers As String
        Dim dtrDealer As SqlDataReader
        Try
            If sCategoryID <> "" Or sCategoryID Is Nothing = False Then
                ' The Dealer_ids lists of the service type are gathered and comma-joined exactly
                ' as in Populate_PromoDealerCategory.
                sSQL = "Select Dealer_ids from tbl_Service_type where type_id_pk=" & SqlNumber(sTypeID)
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                While dtrDealer.Read
                    sDealers = sDealers & dtrDealer("Dealer_ids") & ","
                End While
                dtrDealer.Close()
                ' If the type has no row, Substring on Nothing throws and the box is left as it
                ' was.
                sDealers = sDealers.Substring(0, sDealers.Length - 1)

                ' A dealer must match both lists: its type must be in sCategoryID, and its
                ' User_id_pk must be in the gathered ids. If either list fails SqlNumberList,
                ' nothing is shown.
                sSQL = "Select User_id_pk, Dealer_Type+'--'+Dealer_id +'--'+ User_Name AS Dealer from user_detail UD ,DEALERTYPE_MST DT where user_cat_id_fk=5 and status_id_fk=2 AND DT.Dealer_Type_id =UD.Dealer_type_fk  AND DT.Dealer_Type_id in(" & SqlNumberList(sCategoryID) & ") AND User_id_pk IN (" & SqlNumberList(sDealers) & ")ORDER BY Dealer_Type"
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                If dtrDealer.HasRows Then
                    With pListBox
                        .DataTextField = "Dealer"
                        .DataValueField = "User_id_pk"
                        .DataSource = dtrDealer
                        .DataBind()
                    End With
                End If

                dtrDealer.Close()
                dtrDealer = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Populate_PromoDealerName(ByVal pListBox As ListBox, ByVal sCategoryID As String, ByVal sTypeID As String, ByVal sServiceID As String)
        Dim sSQL As String
        Dim sDealers As String
        Dim dtrDealer As SqlDataReader
        Try
            If sCategoryID <> "" Or sCategoryID Is Nothing = False Then
                ' As in the overload above, but the type row must also belong to sServiceID, and
                ' rows with a NULL or empty Dealer_ids are excluded so the joined list stays well
                ' formed.
                sSQL = "Select Dealer_ids from tbl_Service_type WHERE SER_Id_Fk=" & SqlNumber(sServiceID) & " AND type_id_pk=" & SqlNumber(sTypeID) & " AND Dealer_ids IS NOT NULL AND Dealer_ids!=''"
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                While dtrDealer.Read
                    sDealers = sDealers & dtrDealer("Dealer_ids") & ","
                End While
                dtrDealer.Close()
                sDealers = sDealers.Substring(0, sDealers.Length - 1)

                sSQL = "Select User_id_pk, Dealer_Type+'--'+Dealer_id +'--'+ User_Name AS Dealer from user_detail UD ,DEALERTYPE_MST DT where user_cat_id_fk=5 and status_id_fk=2 AND DT.Dealer_Type_id =UD.Dealer_type_fk  AND DT.Dealer_Type_id in(" & SqlNumberList(sCategoryID) & ") AND User_id_pk IN (" & SqlNumberList(sDealers) & ")ORDER BY Dealer_Type"
                dtrDealer = objData.RunSQLReturnDR(sSQL)
                If dtrDealer.HasRows Then
                    With pListBox
                        .DataTextField = "Dealer"
                        .DataValueField = "User_id_pk"
                        .DataSource = dtrDealer
                        .DataBind()
                    End With
                End If

                dtrDealer.Close()
                dtrDealer = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Service(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        Try
            ' Same services 1 to 6 as Service_Type, but unsorted, with the id aliased SER_ID and a
            ' prompt valued 0 instead of -1.
            sSQL = "SELECT ISNULL(SER_ID_PK,0) AS SER_ID, ISNULL(SER_NAME,'') AS SER_NAME FROM TBL_SERVICE WHERE SER_ID_PK IN (1,2,3,4,5,6)"

            pDropDown.Items.Clear()
            dtrType = objData.RunSQLReturnDR(sSQL)
            If dtrType.HasRows Then
                With pDropDown
                    .DataSource = dtrType
                    .DataValueField = "SER_ID"
                    .DataTextField = "SER_NAME"
                    .DataBind()
                End With
            End If
            dtrType.Close()
            pDropDown.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Service--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Service_Type(ByVal pServiceId As String, ByVal pVendorId As String, ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        ' Service "9" reads TBL_ST_SUB_TYPE and ignores the service id; other services read
        ' TBL_SERVICE_TYPE filtered by it. Both branches already contain a WHERE clause, so the
        ' vendor condition below can begin with AND.
        If pServiceId <> "9" Then
            sSQL = " SELECT ISNULL(TYPE_ID_PK,0) AS TYPE_ID, ISNULL(TYPE_NAME,'') AS TYPE_NAME " & _
                   "FROM TBL_SERVICE_TYPE  WHERE STATUS = 1 AND SER_ID_FK = " & SqlNumber(pServiceId)
        Else
            sSQL = " SELECT ISNULL(SUB_TYPE_ID_PK,0) AS TYPE_ID, ISNULL(SUB_TYPE_NAME,'') AS TYPE_NAME " & _
                   "FROM TBL_ST_SUB_TYPE WHERE SUB_TYPE_STATUS = 1 "
        End If

        ' An empty vendor id or "0" means no vendor filter.
        If (pVendorId <> "" And pVendorId <> "0") Then
            sSQL = sSQL & " AND VENDOR_ID_FK = " & SqlNumber(pVendorId)
        End If

        Try
            pDropDown.Items.Clear()
            dtrType = objData.RunSQLReturnDR(sSQL)
            If dtrType.HasRows Then
                With pDropDown
                    .DataSource = dtrType
                    .DataValueField = "TYPE_ID"
                    .DataTextField = "TYPE_NAME"
                    .DataBind()
                End With
            End If
            dtrType.Close()
            pDropDown.Items.Insert(0, New ListItem("--Select Campaign Type--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Promotional_Offers(ByVal pServiceId As String, ByVal pServiceTypeId As String, ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrType As SqlDataReader
        ' Both the service and the type must be numeric; if either is not, the NULL comparison
        ' leaves only the prompt.
        sSQL = "SELECT ISNULL(PROMO_ID_PK,0) AS PROMO_ID, ISNULL(PROMO_NAME,'') AS PROMO_NAME " & _
               "FROM TBL_PROMOTION_OFFER WHERE SER_ID_FK = " & SqlNumber(pServiceId) & " AND TYPE_ID_FK = " & SqlNumber(pServiceTypeId)
        Try
            pDropDown.Items.Clear()
            dtrType = objData.RunSQLReturnDR(sSQL)
            If dtrType.HasRows Then
                With pDropDown
                    .DataSource = dtrType
                    .DataValueField = "PROMO_ID"
                    .DataTextField = "PROMO_NAME"
                    .DataBind()
                End With
            End If
            dtrType.Close()
            pDropDown.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select Promotion Offer--", 0))
        Catch ex As Exception
        Finally
            dtrType = Nothing
        End Try
    End Sub

    Public Sub Populate_Order_Status(ByVal pStatusId As String, ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrStatus As SqlDataReader
        ' Only statuses with a higher id than pStatusId are offered, in id order, so current
        ' status 3 lists 4, 5 and onward. A non-numeric status lists none and leaves just the
        ' prompt.
        sSQL = " SELECT ORDER_STATUS_ID_PK AS STATUS_ID, STATUS_DESC " & _
                        "FROM TBL_ORDER_STATUS  " & _
                        "WHERE(ORDER_STATUS_ID_PK > " & SqlNumber(pStatusId) & ")  " & _
                        "ORDER BY ORDER_STATUS_ID_PK "
        Try
            pDropDown.Items.Clear()
            dtrStatus = objData.RunSQLReturnDR(sSQL)
            If dtrStatus.HasRows Then
                With pDropDown
                    .DataSource = dtrStatus
                    .DataValueField = "STATUS_ID"
                    .DataTextField = "STATUS_DESC"
                    .DataBind()
                End With
            End If
            dtrStatus.Close()
            pDropDown.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--Select--", 0))
        Catch ex As Exception
        Finally
            dtrStatus = Nothing
        End Try
    End Sub

    Public Sub Populate_Shipment_Methods(ByVal pDropDown As DropDownList)
        Dim sSQL As String
        Dim dtrMethod As SqlDataReader
        ' Only active shipment types are listed, with no ORDER BY.
        sSQL = " SELECT SHIP_ID_PK, SHIP_TYPE FROM TBL_SHIPMENT_TYPE WHERE STATUS=1"
        Try
            pDropDown.Items.Clear()
            dtrMethod = objData.RunSQLReturnDR(sSQL)
            If dtrMethod.HasRows Then
                With pDropDown
                    .DataSource = dtrMethod
                    .DataValueField = "SHIP_ID_PK"
                    .DataTextField = "SHIP_TYPE"
                    .DataBind()
                End With
            End If
            dtrMethod.Close()
            pDropDown.Items.Insert(0, New ListItem("--Select--", 0))
        Catch ex As Exception
        Finally
            dtrMethod = Nothing
        End Try
    End Sub
    Public Sub Populate_User_Categories(ByVal pDropDown As DropDownList, ByVal pCategoryIds As String)
        Dim sSQL As String = ""
        Dim dtrCategory As SqlDataReader
        ' Same category lookup as Populate_Category, but the list is cleared first and a prompt
        ' valued 0 is added.
        sSQL = " SELECT USERCAT_ID_PK, USERCAT_DESC FROM USERCATEGORY_MST WHERE USERCAT_ID_PK IN (" & SqlNumberList(pCategoryIds) & ") ORDER BY USERCAT_ID_PK"
        Try
            pDropDown.Items.Clear()
            dtrCategory = objData.RunSQLReturnDR(sSQL)
            If dtrCategory.HasRows Then
                With pDropDown
                    .DataSource = dtrCategory
                    .DataValueField = "USERCAT_ID_PK"
                    .DataTextField = "USERCAT_DESC"
                    .DataBind()
                End With
            End If
            dtrCategory.Close()
            pDropDown.Items.Insert(0, New ListItem("--Select User Category--", 0))
        Catch ex As Exception
        Finally
            dtrCategory = Nothing
        End Try
    End Sub

    Public Sub Populate_EmailTemplate(ByVal pDropDown As DropDownList)
        Dim sSQL As String = ""
        Dim dtrTemplate As SqlDataReader
        ' Active templates are shown by subject, a missing subject as '', with no ORDER BY.
        sSQL = "SELECT TEMPLATE_ID_PK, ISNULL(TEMPLATE_SUBJECT,'') AS SUBJECT FROM TBL_EMAIL_TEMPLATE WHERE ISACTIVE = 1"
        Try
            pDropDown.Items.Clear()
            dtrTemplate = objData.RunSQLReturnDR(sSQL)
            If dtrTemplate.HasRows Then
                With pDropDown
                    .DataSource = dtrTemplate
                    .DataValueField = "TEMPLATE_ID_PK"
                    .DataTextField = "SUBJECT"
                    .DataBind()
                End With
            End If
            dtrTemplate.Close()
            pDropDown.Items.Insert(0, New ListItem("--Select--", 0))
        Catch ex As Exception
        Finally
            dtrTemplate = Nothing
        End Try
    End Sub

    Public Sub Populate_Dealer(ByVal pDropDown As DropDownList)
        Dim dtrDealer As SqlDataReader
        Try
            pDropDown.Items.Clear()

            ' Rows come from stored procedure PS_PRIORITY with @Call_Type 1, and the result must
            ' expose User_Name and User_Id_Pk columns.
            dtrDealer = objData.RunSPReturnDR("PS_PRIORITY", _
                                    New SqlParameter("@Call_Type", 1))

            If dtrDealer.HasRows Then
                With pDropDown
                    .DataSource = dtrDealer
                    .DataTextField = "User_Name"
                    .DataValueField = "User_Id_Pk"
                    .DataBind()
                End With
            End If
            dtrDealer.Close()

            pDropDown.Items.Insert(0, New ListItem("--Select Partner--", -1))
        Catch objExp As Exception
        Finally
            dtrDealer = Nothing
        End Try
    End Sub

    Public Sub Populate_Priority(ByVal pUserId As String, ByVal pDropDown As DropDownList)
        Dim dtrPriority As SqlDataReader

        Try
            pDropDown.Items.Clear()

            ' Same procedure with @Call_Type 8. The dealer id travels as a parameter and is not
            ' spliced into SQL text, and the result must expose PRIORITY and P_ID_PK.
            dtrPriority = objData.RunSPReturnDR("PS_PRIORITY", _
                                    New SqlParameter("@Call_Type", 8), _
                                    New SqlParameter("@Dealer_Id", pUserId))
            If dtrPriority.HasRows Then
                With pDropDown
                    .DataSource = dtrPriority
                    .DataTextField = "PRIORITY"
                    .DataValueField = "P_ID_PK"
                    .DataBind()
                End With
            End If
            dtrPriority.Close()

            pDropDown.Items.Insert(0, New ListItem("--Select Priority--", -1))
        Catch objExp As Exception
        Finally
            dtrPriority = Nothing
        End Try
    End Sub

    Public Sub PopulateRunTimeColumns(ByVal dropdown As DropDownList, ByVal iImportId As Integer)
        Dim drColumn As SqlDataReader
        Dim oListItem As ListItem

        ' The import id goes to PS_RUNTIME_UPLOAD as a parameter, with @CallType 1. There is no
        ' Try, so any failure reaches the caller.
        drColumn = objData.RunSPReturnDR("PS_RUNTIME_UPLOAD", New SqlParameter("@CallType", 1), New SqlParameter("@ImportId", iImportId))

        While drColumn.Read
            oListItem = New ListItem(drColumn("COLUMN_NAME"), drColumn("Column_Id"))
            ' Column_Id is split on '-' and its third part picks the colour: "12-4-1" and "12-4-2"
            ' are red, "12-4-0" is dark blue. An id with fewer than two hyphens makes index 2
            ' throw.
            If (drColumn("Column_Id").ToString.Split("-"c)(2) = "1" Or drColumn("Column_Id").ToString.Split("-"c)(2) = "2") Then
                oListItem.Attributes.Add("style", "color:red")
            Else
                oListItem.Attributes.Add("style", "color:darkblue")
            End If
            ' Items are appended without clearing, so a repeated call adds the columns again.
            dropdown.Items.Add(oListItem)
        End While
        drColumn.Close()

        dropdown.Items.Insert(0, New ListItem("--Select Header--", -1))
    End Sub

    Public Sub PopulateProvisionedPartners(ByVal pDropDown As DropDownList, ByVal pUserId As Integer)

        Dim dsMember As DataSet

        Try
            pDropDown.Items.Clear()
            ' PS_MEMBER with @Call_Type "6" (passed as a string) returns the partners for pUserId.
            dsMember = objData.RunSPReturnDataSet("PS_MEMBER", New SqlParameter("@Call_Type", "6"), New SqlParameter("@MemberId", pUserId))
            ' Binding needs a DataSet whose first table has rows; binding to the DataSet itself
            ' uses that first table. Because the list was cleared first, an empty result leaves
            ' only the "-1" prompt.
            If Not (dsMember Is Nothing) Then
                If dsMember.Tables.Count > 0 Then
                    If dsMember.Tables(0).Rows.Count > 0 Then
                        With dsMember.Tables(0)
                            pDropDown.DataTextField = "User_Name"
                            pDropDown.DataValueField = "User_Id_Pk"
                            pDropDown.DataSource = dsMember
                            pDropDown.DataBind()
                        End With
                    End If
                End If
            End If
            pDropDown.Items.Insert(0, New ListItem("--Select--", "-1"))
        Catch objExp As Exception

        Finally
            dsMember = Nothing
        End Try

    End Sub

#End Region


End Class
