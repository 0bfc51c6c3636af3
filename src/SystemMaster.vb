''' <summary>
''' Builds SQL text for the admin list pages of several lookup tables, and flips their active flag.
''' Each public query string is a SELECT with a {0} slot for a WHERE clause. SearchData picks one of
''' these strings by type name, fills the slot from a search text and a status value, and returns
''' the SQL for the caller to run. Most list queries rename their key column to ID and their text
''' column to TYPE, and fill the other shared column names with literal text, so one grid layout can
''' show any of them. Where a table has a status column, the query turns it into HTML image markup.
''' ActiveDeactive flips that column for one row through objData.RunSQL.
''' </summary>
Public Class SystemMaster
    '<===============================
    'GLOBAL VARIABLES - PUBLIC
    '<===============================
    'Base list queries, {0} takes the WHERE clause
    Public CONPartnerSql As String = "SELECT DEALER_TYPE_ID AS ID, " & _
                                     "DEALER_TYPE AS TYPE," & _
                                     "'DISPLAY ORDER' AS DO , " & _
                                     "CASE ISACTIVE  " & _
                                     "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                     "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                     "END AS STATUS," & _
                                     "'ABB' AS ABB," & _
                                     "'MP' AS MP," & _
                                     "'DP' AS DP, " & _
                                     "'SSP' AS SSP," & _
                                     "'TEMP' AS TEMP " & _
                                     "FROM DEALERTYPE_MST {0} ORDER BY DEALER_TYPE"

    ''' <summary>
    ''' Region has no status column, so STATUS is only literal text, and SearchData filters this
    ''' list by name alone.
    ''' </summary>
    Public CONRegionSql As String = "SELECT REGION_ID AS ID," & _
                                    "REGION AS TYPE," & _
                                    "'STATUS' AS STATUS," & _
                                    "'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                    "'SSP' AS SSP,'TEMP' AS TEMP,'DISPLAY ORDER' AS DO FROM REGION_MST {0} ORDER BY REGION"

    ''' <summary>
    ''' ABB comes from the real STATE_SHORT column; apart from ID and TYPE, every other column is
    ''' placeholder text.
    ''' </summary>
    Public CONStateSql As String = "SELECT STATE_ID_PK AS ID,STATE AS TYPE,'STATUS' AS STATUS,STATE_SHORT AS ABB,'MP' AS MP,'DP' AS DP, 'SSP' AS SSP,'DISPLAY ORDER' AS DO, 'TEMP'AS TEMP FROM STATES {0} ORDER BY STATE"

    ''' <summary>
    ''' Unlike the placeholder queries, ABB, MP, DP, SSP and DO return real item values, and there
    ''' is no TEMP column. Rows sort by DISPLAY_ORDER first, and items with the same order fall back
    ''' to alphabetical description.
    ''' </summary>
    Public CONItemSql As String = " SELECT ITEM_ID AS ID," & _
                                  "ITEM_DESC AS TYPE," & _
                                  "ITEM_SHORT AS ABB," & _
                                  "MARKET_POINTS AS MP," & _
                                  "DEALER_PRICE AS DP," & _
                                  "SWEEP_STAKES_POINTS AS SSP," & _
                                  "Display_Order AS DO," & _
                                  "CASE ISACTIVE  " & _
                                  "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                  "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                  "END AS STATUS " & _
                                  "FROM ITEM_MST {0} ORDER BY DISPLAY_ORDER,ITEM_DESC"

    ''' <summary>
    ''' Reads the same ITEM_MST table as CONItemSql but keeps only ID, description and short code,
    ''' ordered by short code, so the list reads in code order rather than display order.
    ''' </summary>
    Public CONSerialNoSql = " SELECT ITEM_ID AS ID," & _
                            "ITEM_DESC AS TYPE," & _
                            "'STAUS' AS STATUS," & _
                            "ITEM_SHORT AS ABB," & _
                            "'MP' AS MP,'DP' AS DP, " & _
                            "'SSP' AS SSP,'TEMP' AS TEMP,'DISPLAY ORDER' AS DO " & _
                            "FROM ITEM_MST {0} ORDER BY ITEM_SHORT"

    ''' <summary>
    ''' Here the CASE tests a column named STATUS, not ISACTIVE, and its result is also aliased
    ''' STATUS. This is why SearchData filters roles with "STATUS = n".
    ''' </summary>
    Public CONRoleSql As String = "SELECT ROLE_ID AS ID, ROLE AS TYPE ," & _
                                  " CASE STATUS  " & _
                                  "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                  "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                  " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                  "'SSP' AS SSP,'TEMP' AS TEMP,'DISPLAY ORDER' AS DO " & _
                                  " FROM ROLE_MST {0} ORDER BY ROLE"

    ''' <summary>
    ''' Same shape as the role query: the flag lives in SOURCE_MST.STATUS, which SearchData and
    ''' ActiveDeactive both use for this type.
    ''' </summary>
    Public CONSourceSql As String = "SELECT SOURCE_ID AS ID, SOURCE AS TYPE ," & _
                                    " CASE STATUS  " & _
                                    "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                    "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                    " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                    "'SSP' AS SSP,'TEMP' AS TEMP ,'DISPLAY ORDER' AS DO " & _
                                    " FROM SOURCE_MST {0} ORDER BY SOURCE"

    ''' <summary>
    ''' ISNULL maps a null ACTION_TYPE to an empty string, so TYPE is never null in the grid; those
    ''' rows sort first under ORDER BY ACTION_TYPE.
    ''' </summary>
    Public CONActionSql As String = "SELECT ACTION_ID_PK AS ID, " & _
                                    "ISNULL(ACTION_TYPE,'') AS TYPE," & _
                                    "'STATUS' AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                    "'SSP' AS SSP,'TEMP' AS TEMP,'DISPLAY ORDER' AS DO " & _
                                    " FROM ACTION_TYPE {0} ORDER BY ACTION_TYPE"


    ''' <summary>
    ''' As with actions, ISNULL keeps TYPE non-null; a null INTEREST_TYPE shows as an empty cell.
    ''' </summary>
    Public CONAreaOfInterestSql As String = "SELECT INTEREST_ID_PK AS ID, " & _
                                            "ISNULL(INTEREST_TYPE,'')AS TYPE," & _
                                            "'STATUS' AS STATUS," & _
                                            "'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                            "'SSP' AS SSP,'TEMP' AS TEMP,'DISPLAY ORDER' AS DO " & _
                                            " FROM AREA_OF_INTEREST {0} ORDER BY INTEREST_TYPE"

    ''' <summary>
    ''' In every CASE of this form, 1 shows the deactivate image and 0 the activate image, so the
    ''' image names the action a click would take. Any other value, including NULL, matches no WHEN
    ''' and yields a NULL STATUS, so no image.
    ''' </summary>
    Public CONSizeSql As String = "SELECT REVENUE_ID_PK as ID, REVENUE AS Type,'DISPLAY ORDER' AS DO  , " & _
                                  "CASE ISACTIVE  " & _
                                  "WHEN 1 THEN '<div align=center><img src=''../IMAGES/LEAD/deactivate.gif''  border=''0'' align=''absmiddle'' alt=''Deactivate''></div>'  " & _
                                  "WHEN 0 THEN '<div align=center><img src=''../IMAGES/LEAD/activate.gif'' border=''0'' align=''absmiddle'' alt=''Activate''></div>' " & _
                                  " END AS STATUS,'Abb' AS Abb,'MP' AS MP,'DP' AS DP, " & _
                                  "'SSP' AS SSP,'TEMP' AS TEMP" & _
                                  " FROM ANNUALRANGE_MST {0} ORDER BY REVENUE"

    ''' <summary>
    ''' Dealer levels use ISACTIVE, matching the PLevel branches of SearchData and ActiveDeactive.
    ''' </summary>
    Public CONPLevelSql As String = "SELECT DEALER_LEVEL_ID_PK AS ID, DEALER_LEVEL AS TYPE,'DISPLAY ORDER' AS DO  , " & _
                                    "CASE ISACTIVE  " & _
                                    "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                    "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                    " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                    "'SSP' AS SSP,'TEMP' AS TEMP " & _
                                    " FROM DEALERLEVEL_MST {0} ORDER BY DEALER_LEVEL"

    ''' <summary>
    ''' Contact titles keep their flag in STATUS, so the Title search adds "STATUS = n" rather than
    ''' ISACTIVE.
    ''' </summary>
    Public CONTitleSql As String = "SELECT CONTACT_TITLE_ID AS ID, CONTACT_TITLE AS TYPE,'DISPLAY ORDER' AS DO  , " & _
                                   "CASE STATUS  " & _
                                   "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                   "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                   " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                   "'SSP' AS SSP,'TEMP' AS TEMP " & _
                                   " FROM CONTACT_TITLE {0} ORDER BY CONTACT_TITLE"

    ''' <summary>
    ''' Employee ranges also use STATUS; ordering is by the EMPLOYEE text, so ranges sort as
    ''' strings, not numbers.
    ''' </summary>
    Public CONEmployeeSql As String = "SELECT EMPRANGE_ID_PK AS ID, EMPLOYEE AS TYPE,'DISPLAY ORDER' AS DO ," & _
                                      " CASE STATUS  " & _
                                      "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                      "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                      " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                      "'SSP' AS SSP,'TEMP' AS TEMP " & _
                                      " FROM EMPRANGE_MST {0} ORDER BY EMPLOYEE"

    ''' <summary>
    ''' The Vendor type reads TBL_SHIPMENT_TYPE; its key SHIP_ID_PK is the same column
    ''' ActiveDeactive updates for "Vendor".
    ''' </summary>
    Public CONVendorSql As String = "SELECT SHIP_ID_PK AS ID, SHIP_TYPE AS TYPE,'DISPLAY ORDER' AS DO , " & _
                                    "CASE STATUS  " & _
                                    "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                    "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                    " END AS STATUS,'ABB' AS ABB,'MP' AS MP,'DP' AS DP, " & _
                                    "'SSP' AS SSP,'TEMP' AS TEMP  " & _
                                    " FROM TBL_SHIPMENT_TYPE {0} ORDER BY SHIP_TYPE"

    ''' <summary>
    ''' Unlike most list queries, this one keeps the native column names INDUSTRY_ID and
    ''' INDUSTRY_TYPE and returns a real DISPLAY_ORDER. A null order becomes 0, so such rows sort
    ''' ahead of rows with a positive order and are then ordered by name.
    ''' </summary>
    Public CONIndustrySql As String = "SELECT INDUSTRY_ID, INDUSTRY_TYPE  , " & _
                                  "CASE STATUS  " & _
                                  "WHEN 1 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF''  BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''DEACTIVATE''></DIV>'  " & _
                                  "WHEN 0 THEN '<DIV ALIGN=CENTER><IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' BORDER=''0'' ALIGN=''ABSMIDDLE'' ALT=''ACTIVATE''></DIV>' " & _
                                  " END AS STATUS,ISNULL(DISPLAY_ORDER,0) AS DISPLAY_ORDER " & _
                                  " FROM INDUSTRY_MST {0} ORDER BY DISPLAY_ORDER,INDUSTRY_TYPE"

    ''' <summary>
    ''' A caller fills two slots: {0} is the new display order and {1} the industry id; e.g.
    ''' formatting with 3 and 12 gives "... SET DISPLAY_ORDER=3 WHERE INDUSTRY_ID=12".
    ''' </summary>
    Public CONUpdateIndustryOrser As String = "UPDATE INDUSTRY_MST SET DISPLAY_ORDER={0} WHERE INDUSTRY_ID={1}"

    ''' <summary>
    ''' This CASE uses WHEN ISACTIVE=1 ... ELSE, so any value other than 1, NULL included, gets the
    ''' activate image. The raw ISACTIVE value and a fixed edit-image column are returned beside it.
    ''' </summary>
    Public CONTelemarketingSql As String = "SELECT SCRIPTID, SNAME, " & _
                                            " CASE WHEN ISACTIVE=1 THEN " & _
                                            " '<IMG SRC=''../IMAGES/LEAD/DEACTIVATE.GIF'' ALT=''ACTIVATE'' BORDER=''0''/>' " & _
                                            " ELSE " & _
                                            " '<IMG SRC=''../IMAGES/LEAD/ACTIVATE.GIF'' ALT=''DE-ACTIVATE'' BORDER=''0''/>' END AS STATUS,ISACTIVE," & _
                                            "'<IMG SRC=''../IMAGES/LEAD/EDIT.GIF'' ALT=''EDIT'' BORDER=''0''/>' AS EDIT FROM CAMPAIGN_SCRIPT_MST {0} ORDER BY SNAME"

    '<===============================
    'GLOBAL VARIABLES - PRIVATE
    '<===============================
    Dim objData As New DataAccess.clsDataAccess
    Dim objDataValidation As New DataValidation
    Dim objMasterPopulate As New MasterPopulate
    Dim DR As SqlClient.SqlDataReader
    Dim DS As DataSet
    ''' <summary>
    ''' sSql is held at class level and written by ActiveDeactive on each call, so calls on one
    ''' instance share this field.
    ''' </summary>
    Dim sSql As String

    '<===================================================================
    'Function returns the SQL query as per the criteria supplied
    '<===================================================================
    Public Function SearchData(ByVal sTypeName As String, ByVal sSearchCriteria As String, ByVal sStatus As String) As String
        ' sBaseSQL is only set inside a matching branch, so an unknown type name returns Nothing.
        ' So does a name-only type (Region, State, SerialNo, Action, AreaOfInterest) called with
        ' empty search text, instead of the full list.
        Dim sBaseSQL As String
        ' When both the search text and the status are empty, sWhere stays Nothing, and
        ' String.Format inserts an empty string, so the query lists every row.
        Dim sWhere As String
        ' Any exception in here is caught below with no handling, and the function then returns
        ' its default value, Nothing.
        Try
            ' Doubling single quotes keeps the text inside the LIKE '...' literal; for example
            ' O'Neil becomes O''Neil, which SQL Server reads back as O'Neil.
            sSearchCriteria = Replace(sSearchCriteria, "'", "''")
            ' Val keeps only the leading number, so "1" stays "1", and text such as "abc" becomes
            ' "0". Only numeric text ever reaches the ISACTIVE or STATUS comparison.
            If sStatus <> "" Then sStatus = CStr(Val(sStatus))
            ' Each status-aware type uses the same three cases: text only gives LIKE, text and
            ' status give LIKE plus the flag test, and status only gives the flag test.
            If sTypeName = "Partner" Then
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE DEALER_TYPE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE DEALER_TYPE LIKE '%" & sSearchCriteria & "%' AND ISACTIVE = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE ISACTIVE = " & sStatus
                End If
                ' With text "Gold" and status "1", this yields "... FROM DEALERTYPE_MST WHERE
                ' DEALER_TYPE LIKE '%Gold%' AND ISACTIVE = 1 ORDER BY DEALER_TYPE".
                sBaseSQL = String.Format(CONPartnerSql, sWhere)

            ElseIf sTypeName = "Region" Then
                ' Region ignores sStatus, because its query has no real status column.
                If sSearchCriteria <> "" Then
                    sBaseSQL = String.Format(CONRegionSql, "WHERE Region LIKE '%" & sSearchCriteria & "%'")
                End If

            ElseIf sTypeName = "State" Then
                If sSearchCriteria <> "" Then
                    sBaseSQL = String.Format(CONStateSql, "WHERE STATE LIKE '%" & sSearchCriteria & "%'")
                End If

            ElseIf sTypeName = "Item" Then
                ' Item search matches the short code ITEM_SHORT, not the description shown as
                ' TYPE.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE ITEM_SHORT LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE ITEM_SHORT LIKE '%" & sSearchCriteria & "%' AND ISACTIVE = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE ISACTIVE = " & sStatus
                End If
                sBaseSQL = String.Format(CONItemSql, sWhere)

            ElseIf sTypeName = "SerialNo" Then
                ' SerialNo also matches ITEM_SHORT, the column its list is sorted by.
                If sSearchCriteria <> "" Then
                    sBaseSQL = String.Format(CONSerialNoSql, "WHERE ITEM_SHORT LIKE '%" & sSearchCriteria & "%'")
                End If

            ElseIf sTypeName = "Role" Then
                ' Roles compare against STATUS, matching the column CONRoleSql tests in its CASE.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE ROLE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE ROLE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = " WHERE  STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONRoleSql, sWhere)

            ElseIf sTypeName = "Source" Then
                ' Sources follow the same pattern and also compare against STATUS.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE SOURCE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE SOURCE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONSourceSql, sWhere)
            ElseIf sTypeName = "Action" Then
                ' Action is name-only; status is ignored and empty text returns Nothing.
                If sSearchCriteria <> "" Then
                    sBaseSQL = String.Format(CONActionSql, "WHERE ACTION_TYPE LIKE '%" & sSearchCriteria & "%'")
                End If

            ElseIf sTypeName = "AreaOfInterest" Then
                ' AreaOfInterest is name-only as well, matching INTEREST_TYPE.
                If sSearchCriteria <> "" Then
                    sBaseSQL = String.Format(CONAreaOfInterestSql, "WHERE INTEREST_TYPE LIKE '%" & sSearchCriteria & "%'")
                End If

            ElseIf sTypeName = "Size" Then
                ' LIKE on REVENUE matches range text, so searching "10" finds every range label
                ' containing those characters.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE REVENUE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE REVENUE LIKE '%" & sSearchCriteria & "%' AND ISACTIVE = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE ISACTIVE = " & sStatus
                End If
                sBaseSQL = String.Format(CONSizeSql, sWhere)

            ElseIf sTypeName = "PLevel" Then
                ' Dealer levels filter on ISACTIVE, the column their CASE renders.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE DEALER_LEVEL LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE DEALER_LEVEL LIKE '%" & sSearchCriteria & "%' AND ISACTIVE = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE ISACTIVE = " & sStatus
                End If
                sBaseSQL = String.Format(CONPLevelSql, sWhere)

            ElseIf sTypeName = "Title" Then
                ' Titles filter on STATUS, in line with CONTitleSql.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE CONTACT_TITLE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE CONTACT_TITLE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONTitleSql, sWhere)

            ElseIf sTypeName = "Employee" Then
                ' Employee ranges filter on STATUS, in line with CONEmployeeSql.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE EMPLOYEE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE EMPLOYEE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONEmployeeSql, sWhere)

            ElseIf sTypeName = "Vendor" Then
                ' Vendor text is matched against SHIP_TYPE in TBL_SHIPMENT_TYPE.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE SHIP_TYPE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE SHIP_TYPE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONVendorSql, sWhere)

            ElseIf sTypeName = "Industry" Then
                ' Industry filters on STATUS; the result keeps the native column names from
                ' CONIndustrySql, not ID and TYPE.
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE INDUSTRY_TYPE LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE INDUSTRY_TYPE LIKE '%" & sSearchCriteria & "%' AND STATUS = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE STATUS = " & sStatus
                End If
                sBaseSQL = String.Format(CONIndustrySql, sWhere)

            ElseIf sTypeName = "Telemarketing" Then
                ' With text "Intro" and status "1", the clause becomes "WHERE SNAME LIKE '%Intro%'
                ' AND ISACTIVE = 1".
                If sSearchCriteria <> "" And sStatus = "" Then
                    sWhere = "WHERE SNAME LIKE '%" & sSearchCriteria & "%'"
                ElseIf sStatus <> "" And sSearchCriteria <> "" Then
                    sWhere = "WHERE SNAME LIKE '%" & sSearchCriteria & "%' AND ISACTIVE = " & sStatus
                ElseIf sStatus <> "" And sSearchCriteria = "" Then
                    sWhere = "WHERE ISACTIVE = " & sStatus
                End If
                sBaseSQL = String.Format(CONTelemarketingSql, sWhere)

            End If
            ' The caller gets the SQL text only; nothing is run here.
            SearchData = sBaseSQL
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Flips the 1/0 flag of one row. The accepted type names match the status-aware types in
    ''' SearchData; any other name, Region or State for example, matches no branch.
    ''' </summary>
    Public Sub ActiveDeactive(ByVal sType As String, ByVal iTypeId As Integer)
        Try
            ' Resetting first means an unmatched type leaves an empty string rather than the
            ' statement from an earlier call on this instance.
            sSql = ""
            If sType = "Partner" Then
                ' The CASE turns 1 into 0 and 0 into 1; any other value, NULL included, becomes
                ' NULL. Trim turns the integer into text, so id 42 gives "WHERE DEALER_TYPE_ID =
                ' 42".
                sSql = "UPDATE DEALERTYPE_MST SET ISACTIVE = (SELECT CASE ISACTIVE WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE DEALER_TYPE_ID = " & Trim(iTypeId)
            ElseIf sType = "Source" Then
                sSql = "UPDATE SOURCE_MST SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE SOURCE_ID = " & Trim(iTypeId)
            ElseIf sType = "Role" Then
                sSql = "UPDATE ROLE_MST SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE ROLE_ID = " & Trim(iTypeId)
            ElseIf sType = "Size" Then
                sSql = "UPDATE ANNUALRANGE_MST SET ISACTIVE = (SELECT CASE ISACTIVE WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE REVENUE_ID_PK = " & Trim(iTypeId)
            ElseIf sType = "PLevel" Then
                sSql = "UPDATE DEALERLEVEL_MST SET ISACTIVE = (SELECT CASE ISACTIVE WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE DEALER_LEVEL_ID_PK = " & Trim(iTypeId)
            ElseIf sType = "Title" Then
                sSql = "UPDATE CONTACT_TITLE SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE CONTACT_TITLE_ID = " & Trim(iTypeId)
            ElseIf sType = "Employee" Then
                sSql = "UPDATE EMPRANGE_MST SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE EMPRANGE_ID_PK = " & Trim(iTypeId)
            ElseIf sType = "Vendor" Then
                sSql = "UPDATE TBL_SHIPMENT_TYPE SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE SHIP_ID_PK = " & Trim(iTypeId)
            ElseIf sType = "Item" Then
                sSql = " UPDATE ITEM_MST SET ISACTIVE = (SELECT CASE ISACTIVE WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE ITEM_ID = " & Trim(iTypeId)
            ElseIf sType = "Industry" Then
                sSql = "UPDATE INDUSTRY_MST SET STATUS = (SELECT CASE STATUS WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE INDUSTRY_ID = " & Trim(iTypeId)
            ElseIf sType = "Telemarketing" Then
                sSql = "UPDATE CAMPAIGN_SCRIPT_MST SET ISACTIVE = (SELECT CASE ISACTIVE WHEN 1 THEN 0 WHEN 0 THEN 1 END ) WHERE SCRIPTID = " & Trim(iTypeId)
            End If
            ' Runs the statement through the data access object, including the empty string when
            ' no type matched. Any exception is caught below, and the Sub returns normally with no
            ' result to check.
            objData.RunSQL(sSql)
        Catch ex As Exception

        End Try
    End Sub

End Class
