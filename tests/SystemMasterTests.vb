''' <summary>
''' Checks the SQL text that SystemMaster.SearchData builds from a type, a criteria string and a
''' status string, then runs those queries against seeded tables. It also checks that ActiveDeactive
''' toggles the flag column of one row for each type it names. Query results come from the Rows
''' helper and table contents from Seed. One SystemMaster instance serves every call in a test, so
''' the last block of the flip test also shows that an earlier call leaves nothing behind that
''' changes a later one.
''' </summary>
Public Class SystemMasterTests

    Private ReadOnly objMaster As New Utility.SystemMaster

    <Fact>
    Public Sub SearchData_WhereClauseFromCriteriaAndStatus()
        ' A quote in the criteria is doubled, so O'Neil becomes O''Neil inside the LIKE pattern,
        ' and an empty status adds no STATUS term.
        Assert.EndsWith("FROM ROLE_MST WHERE ROLE LIKE '%O''Neil%' ORDER BY ROLE", objMaster.SearchData("Role", "O'Neil", ""))
        ' A status of "0x" still gives STATUS = 0; the doubled spaces around WHERE are asserted
        ' literally, so the expected text must match them exactly.
        Assert.EndsWith("FROM ROLE_MST  WHERE  STATUS = 0 ORDER BY ROLE", objMaster.SearchData("Role", "", "0x"))
        ' With both criteria and status, the two terms are joined by AND.
        Assert.EndsWith("FROM ROLE_MST WHERE ROLE LIKE '%adm%' AND STATUS = 1 ORDER BY ROLE", objMaster.SearchData("Role", "adm", "1"))
        ' With neither, no WHERE is written and only the ORDER BY remains.
        Assert.EndsWith("FROM ROLE_MST  ORDER BY ROLE", objMaster.SearchData("Role", "", ""))
        ' types that search by criteria alone give no query without it
        Assert.Null(objMaster.SearchData("Region", "", "1"))
        ' An unknown type also gives Nothing rather than a query.
        Assert.Null(objMaster.SearchData("Unknown", "adm", "1"))
    End Sub

    <Fact>
    Public Sub SearchData_QueryGivesTheMatchingRows()
        ' Golden Age is the one inactive row, so it shows what the status filter keeps and drops.
        Seed("DEALERTYPE_MST", "INSERT INTO DEALERTYPE_MST VALUES (1, 'Gold', 1), (2, 'Silver', 1), (3, 'Golden Age', 0)")
        ' Criteria GOLD matches Gold and Golden Age but not Silver, so the LIKE match ignores
        ' case, and an empty status keeps the inactive row.
        Dim objRows As DataRowCollection = Rows(objMaster.SearchData("Partner", "GOLD", ""))
        Assert.Equal({"Gold", "Golden Age"}, objRows.Cast(Of DataRow)().Select(Function(objRow) objRow("TYPE").ToString()))
        ' The STATUS column of an active row holds markup whose ALT text offers to deactivate it.
        Assert.Contains("ALT='DEACTIVATE'", objRows(0)("STATUS").ToString())
        objRows = Rows(objMaster.SearchData("Partner", "gold", "0"))
        ' Status 0 with criteria gold leaves only row 3, the one whose flag is 0.
        Assert.Equal(3, CInt(objRows.Cast(Of DataRow)().Single()("ID")))

        ' Each type is queried with and without a status; only that the SQL runs and returns a row
        ' collection is checked, not its contents.
        For Each sType As String In {"Partner", "Region", "State", "Item", "SerialNo", "Role", "Source", "Action", "AreaOfInterest",
                                     "Size", "PLevel", "Title", "Employee", "Vendor", "Industry", "Telemarketing"}
            Assert.NotNull(Rows(objMaster.SearchData(sType, "a", "")))
            Assert.NotNull(Rows(objMaster.SearchData(sType, "a", "1")))
        Next
    End Sub

    <Fact>
    Public Sub ActiveDeactive_FlipsTheRowAndBack()
        ' Each entry holds the type name, its table, its id column and the flag column that
        ' ActiveDeactive flips.
        For Each arrType As String() In {({"Partner", "DEALERTYPE_MST", "DEALER_TYPE_ID", "ISACTIVE"}),
                                         ({"Source", "SOURCE_MST", "SOURCE_ID", "STATUS"}),
                                         ({"Role", "ROLE_MST", "ROLE_ID", "STATUS"}),
                                         ({"Size", "ANNUALRANGE_MST", "REVENUE_ID_PK", "ISACTIVE"}),
                                         ({"PLevel", "DEALERLEVEL_MST", "DEALER_LEVEL_ID_PK", "ISACTIVE"}),
                                         ({"Title", "CONTACT_TITLE", "CONTACT_TITLE_ID", "STATUS"}),
                                         ({"Employee", "EMPRANGE_MST", "EMPRANGE_ID_PK", "STATUS"}),
                                         ({"Vendor", "TBL_SHIPMENT_TYPE", "SHIP_ID_PK", "STATUS"}),
                                         ({"Item", "ITEM_MST", "ITEM_ID", "ISACTIVE"}),
                                         ({"Industry", "INDUSTRY_MST", "INDUSTRY_ID", "STATUS"}),
                                         ({"Telemarketing", "CAMPAIGN_SCRIPT_MST", "SCRIPTID", "ISACTIVE"})}
            ' String.Format takes the array as its argument list, so {1}, {2} and {3} pick the
            ' table, id and flag; for Partner this gives SELECT ISACTIVE FROM DEALERTYPE_MST ORDER
            ' BY DEALER_TYPE_ID.
            Dim sFlag As String = String.Format("SELECT {3} FROM {1} ORDER BY {2}", arrType)
            ' Rows 7 and 8 both start active, so flipping 7 must leave 8 untouched.
            Seed(arrType(1), String.Format("INSERT INTO {1} ({2}, {3}) VALUES (7, 1), (8, 1)", arrType))
            objMaster.ActiveDeactive(arrType(0), 7)
            Assert.Equal({0, 1}, Rows(sFlag).Cast(Of DataRow)().Select(Function(objRow) CInt(objRow(0))))
            objMaster.ActiveDeactive(arrType(0), 7)
            ' A second call on the same id turns 7 back to 1, so the call toggles rather than
            ' sets.
            Assert.Equal({1, 1}, Rows(sFlag).Cast(Of DataRow)().Select(Function(objRow) CInt(objRow(0))))
        Next
        ' a type it does not name changes no row, even after one that it names
        objMaster.ActiveDeactive("Region", 7)
        ' Telemarketing is the last type in the list, so its table still reading 1, 1 shows that
        ' the Region call changed nothing there.
        Assert.Equal({1, 1}, Rows("SELECT ISACTIVE FROM CAMPAIGN_SCRIPT_MST ORDER BY SCRIPTID").Cast(Of DataRow)().Select(Function(objRow) CInt(objRow(0))))
    End Sub

End Class
