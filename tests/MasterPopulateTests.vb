Imports System.Web.UI.HtmlControls

Public Class MasterPopulateTests

    Private ReadOnly objPopulate As New Utility.MasterPopulate

    <Fact>
    Public Sub FixedLists_HourMinuteDate()
        Dim ddlHour As New DropDownList, ddlMinute As New DropDownList, ddlDate As New DropDownList
        objPopulate.Populate_Hour(ddlHour)
        objPopulate.Populate_Minute(ddlMinute)
        objPopulate.Populate_Date(ddlDate)
        Assert.Equal(Enumerable.Range(1, 12).Select(Function(i) i.ToString("00")), Texts(ddlHour.Items))
        Assert.Equal(Enumerable.Range(1, 12).Select(Function(i) i.ToString()), Values(ddlHour.Items))
        Assert.Equal(Enumerable.Range(0, 12).Select(Function(i) (i * 5).ToString("00")), Texts(ddlMinute.Items))
        Assert.Equal(Enumerable.Range(0, 12).Select(Function(i) i.ToString()), Values(ddlMinute.Items))
        Assert.Equal(Enumerable.Range(1, 31).Select(Function(i) i.ToString()), Texts(ddlDate.Items))
    End Sub

    <Fact>
    Public Sub PopulatePCSERVER_RangeOfTheType()
        Seed("PC_COUNT_MST", "INSERT INTO PC_COUNT_MST VALUES ('mobiles', 10, 35, 10), ('Portables', 1, 2, 1)")
        Dim ddlCount As New DropDownList
        objPopulate.Populate_PCSERVER(ddlCount, "", "Desktop")
        Assert.Equal({"Select no of Mobiles.", "10", "20", "30"}, Texts(ddlCount.Items))
        Assert.Equal("0", ddlCount.Items(0).Value)
        ' a type without a row gives the default item alone
        ddlCount = New DropDownList
        objPopulate.Populate_PCSERVER(ddlCount, "", "Server")
        Assert.Equal({"Select no of Site."}, Texts(ddlCount.Items))
    End Sub

    <Fact>
    Public Sub FillsFromSqlText_DropDownListListBoxAndHtmlSelect()
        Seed("STATES,INDUSTRY_MST,ITEM_MST,STORE_DTL,CONSUMER_LOCATION",
             "INSERT INTO STATES VALUES (1, 'Texas', 'TX', 2), (2, 'Alaska', 'AK', 1)",
             "INSERT INTO INDUSTRY_MST VALUES (NULL, 'Retail', 1, 2), (4, 'Banking', 1, 1), (5, 'Mining', 0, 0)",
             "INSERT INTO ITEM_MST (ITEM_ID, ITEM_SHORT, ITEM_DESC, DISPLAY_ORDER, ISACTIVE, DEALER_IDS) VALUES " &
             "(1, 'P1', 'Printer', 2, 1, '3,5'), (2, 'S1', 'Scanner', 1, 1, '5'), (3, 'T1', 'Toner', 0, 0, '5'), (4, 'M1', 'Monitor', 0, 1, '15')",
             "INSERT INTO STORE_DTL VALUES (7, 42, '45', 'Main', 1)",
             "INSERT INTO CONSUMER_LOCATION VALUES (12, 'Depot', 3)")

        Dim ddlState As New DropDownList
        objPopulate.Populate_States_WithAbbrivation(ddlState)
        Assert.Equal({"-- Select States --", "AK-Alaska", "TX-Texas"}, Texts(ddlState.Items))
        Assert.Equal({"0", "2", "1"}, Values(ddlState.Items))

        Dim lstIndustry As New ListBox
        objPopulate.Populate_Industry(lstIndustry)
        Assert.Equal({"All", "Banking", "Retail"}, Texts(lstIndustry.Items))
        Assert.Equal({"0", "4", "0"}, Values(lstIndustry.Items))

        Dim selStore As New HtmlSelect
        objPopulate.Populate_Store(selStore, 5)
        Assert.Equal({"S1 : Scanner", "P1 : Printer"}, Texts(selStore.Items))
        Assert.Equal({"S1", "P1"}, Values(selStore.Items))

        Dim ddlLocation As New DropDownList
        objPopulate.Populate_LocationID(ddlLocation, "D1", "42")
        Assert.Equal({"D1000045-Main"}, Texts(ddlLocation.Items))
        ddlLocation = New DropDownList
        objPopulate.Populate_ConsumerLocationWithID(ddlLocation, "3")
        Assert.Equal({"--Select Location--", "12 Depot"}, Texts(ddlLocation.Items))
    End Sub

    <Fact>
    Public Sub FillsInTwoStepsAndFromDataSets()
        Seed("STATES,USER_DETAIL,DEALERTYPE_MST,TBL_SERVICE_TYPE,TBL_VENDOR_MST",
             "INSERT INTO STATES VALUES (1, 'Texas', 'TX', 2), (2, 'Alaska', 'AK', 1), (3, 'Ohio', 'OH', 2)",
             "INSERT INTO USER_DETAIL (USER_ID_PK, USER_NAME, USER_CAT_ID_FK, DEALER_ID, DEALER_TYPE_FK, STATUS_ID_FK, WORKINGSTATE, APPROVED_BY_NATIONAL_FK) VALUES " &
             "(9, 'Ann', 3, NULL, NULL, NULL, '1,3', 7), (10, 'Cy', 3, NULL, NULL, NULL, NULL, 8), (21, 'Bolt Co', 5, 'D21', 1, 2, NULL, NULL), " &
             "(22, 'Cog Co', 5, 'D22', 1, 2, NULL, NULL), (23, 'Dim Co', 5, 'D23', 1, 1, NULL, NULL)",
             "INSERT INTO DEALERTYPE_MST VALUES (1, 'Gold', 1)",
             "INSERT INTO TBL_SERVICE_TYPE (TYPE_ID_PK, DEALER_IDS) VALUES (6, '21,23'), (6, '22')",
             "INSERT INTO TBL_VENDOR_MST VALUES (1, 'Zed', 'Ray', 1), (2, 'Al', NULL, 1), (3, 'Old', 'One', 0)")

        Dim ddlState As New DropDownList
        objPopulate.Working_States(ddlState, "9")
        Assert.Equal({"TX - Texas", "OH - Ohio"}, Texts(ddlState.Items))

        Dim ddlUser As New DropDownList
        objPopulate.Populate_User(ddlUser, 2, "Approved_by_national_fk = 7")
        Assert.Equal({"-- Select User --", "Ann"}, Texts(ddlUser.Items))

        Dim lstDealer As New ListBox
        objPopulate.Populate_PromoDealerName(lstDealer, "1", "6")
        Assert.Equal({"Gold--D21--Bolt Co", "Gold--D22--Cog Co"}, Texts(lstDealer.Items).OrderBy(Function(s) s))

        Dim ddlVendor As New DropDownList
        objPopulate.Pupulate_Vendor(ddlVendor)
        Assert.Equal({"-Select Vendor Name-", "Al ", "Zed Ray"}, Texts(ddlVendor.Items))
        Assert.Equal({"0", "2", "1"}, Values(ddlVendor.Items))
    End Sub

    ' A page fills its lists on every load: each fill gives its connection back.
    <Fact>
    Public Sub ListFills_RunMoreTimesThanThePoolHolds()
        Seed("PC_COUNT_MST,CONSUMER_DETAIL,CONSUMER_LOCATION,USER_DETAIL,STORE_DTL,EMPLOYEE_DTL,CONTACT_TITLE,ROLE_MST,RUNTIME_COLUMN_MST",
             "INSERT INTO PC_COUNT_MST VALUES ('Sites', 1, 2, 1)",
             "INSERT INTO CONSUMER_DETAIL VALUES (3, 'Zinc Co', 1, 1)",
             "INSERT INTO CONSUMER_LOCATION VALUES (12, 'Depot', 3)",
             "INSERT INTO USER_DETAIL (USER_ID_PK, USER_NAME, USER_CAT_ID_FK, DEALER_ID) VALUES (42, 'Bolt Co', 5, 'D1')",
             "INSERT INTO STORE_DTL VALUES (7, 42, '45', 'Main', 1)",
             "INSERT INTO EMPLOYEE_DTL VALUES (9, 7, 42, 'Ann', 1)",
             "INSERT INTO CONTACT_TITLE VALUES (1, 'Mr', 1)",
             "INSERT INTO ROLE_MST VALUES (2, 'Clerk', 1)",
             "INSERT INTO RUNTIME_COLUMN_MST VALUES (4, '1-varchar-0', 'Name')")
        For iLoad As Integer = 1 To 11
            Dim arrLists() As DropDownList = Enumerable.Range(0, 13).Select(Function(i) New DropDownList).ToArray()
            objPopulate.Populate_PCSERVER(arrLists(0), "", "Server")
            objPopulate.Populate_Company_List(arrLists(1))
            objPopulate.Populate_LocationID(arrLists(2), "D1", "42")
            objPopulate.Populate_LocationID(arrLists(3), "42")
            objPopulate.Populate_LocationIdTran(arrLists(4), "42")
            objPopulate.Populate_DealerStoreID(arrLists(5), "D1", "9")
            objPopulate.Populate_ContactTitle(arrLists(6))
            objPopulate.populate_Roles(arrLists(7))
            objPopulate.PopulateRunTimeColumns(arrLists(8), 4)
            objPopulate.Populate_ConsumerLocation(arrLists(9), "3")
            objPopulate.Populate_ConsumerLocationWithID(arrLists(10), "3")
            objPopulate.Populate_DealerID(arrLists(11))
            objPopulate.Populate_Dealer_Id(arrLists(12))
            Assert.Equal({"Select no of Site.|1|2", "Zinc Co", "D1000045-Main", "D1000045-Main", "--Select LocationID--|D1000045-Main",
                          "D1000045-Main", "--Select Title--|Mr", "--Select Role--|Clerk", "--Select Header--|Name", "--Select Location--|Depot",
                          "--Select Location--|12 Depot", "--Select PartnerId--|D1", "--Select PartnerId--|D1"},
                         arrLists.Select(Function(ddlList) String.Join("|", Texts(ddlList.Items))))
        Next
    End Sub

    <Fact>
    Public Sub SicCode_ByStatus()
        Seed("SIC_CODE_MST", "INSERT INTO SIC_CODE_MST VALUES (1, '0111', 1, '1'), (2, '0112', 1, '0'), (3, '0113', 2, '1')")
        Dim lstActive As New ListBox, lstInactive As New ListBox
        objPopulate.Sic_Code(lstActive, True)
        objPopulate.Sic_Code(lstInactive, False)
        Assert.Equal({"0111", "0113"}, Texts(lstActive.Items).OrderBy(Function(s) s))
        Assert.Equal({"2"}, Values(lstInactive.Items))
    End Sub

    <Fact>
    Public Sub FillsFromStoredProcedures()
        Seed("USER_DETAIL,PRIORITY_MST,RUNTIME_COLUMN_MST,TEMPLATE_COLUMN_MST",
             "INSERT INTO USER_DETAIL (USER_ID_PK, USER_NAME, USER_CAT_ID_FK, ASSOCIATEDDEALER) VALUES " &
             "(21, 'Cog Co', 5, NULL), (22, 'Bolt Co', 5, NULL), (30, 'Maker', 13, '22,21'), (31, 'Other', 13, '2')",
             "INSERT INTO PRIORITY_MST VALUES (1, 2, 'Low', 21), (2, 1, 'High', 21), (3, 1, 'Top', 22)",
             "INSERT INTO RUNTIME_COLUMN_MST VALUES (4, '1-varchar-1', 'Name'), (4, '2-int-0', 'Qty'), (5, '3-int-2', 'Other')",
             "INSERT INTO TEMPLATE_COLUMN_MST VALUES (2, 'Zip'), (1, 'City')")

        Dim ddlList As New DropDownList
        objPopulate.Populate_Dealer(ddlList)
        Assert.Equal({"--Select Partner--", "Bolt Co", "Cog Co"}, Texts(ddlList.Items))
        Assert.Equal({"-1", "22", "21"}, Values(ddlList.Items))

        objPopulate.Populate_Priority("21", ddlList)
        Assert.Equal({"--Select Priority--", "1-High", "2-Low"}, Texts(ddlList.Items))
        Assert.Equal({"-1", "2", "1"}, Values(ddlList.Items))

        objPopulate.PopulateProvisionedPartners(ddlList, 30)
        Assert.Equal({"--Select--", "Bolt Co", "Cog Co"}, Texts(ddlList.Items))

        ddlList = New DropDownList
        objPopulate.PopulateRunTimeColumns(ddlList, 4)
        Assert.Equal({"--Select Header--", "Name", "Qty"}, Texts(ddlList.Items))
        Assert.Equal({"color:red", "color:darkblue"}, ddlList.Items.Cast(Of ListItem)().Skip(1).Select(Function(objItem) objItem.Attributes("style")))

        ddlList = New DropDownList
        Dim objTemplate As New Utility.Template_Generator
        objTemplate.Populate_ColumnName(ddlList)
        Assert.Equal({"--Select--", "City", "Zip"}, Texts(ddlList.Items))
        Assert.Equal({"-1", "1", "2"}, Values(ddlList.Items))
    End Sub

End Class
