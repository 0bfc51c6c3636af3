''' <summary>
''' Exercises Template_Generator's two cell checks. ValidateColumn appends error text for a value to
''' a running message. ValidateRuntimeColumnData returns the cleaned value or an error and sets the
''' valid flag passed to it. Both are called through small wrappers with a fixed field name, length
''' and dealer, and the lookup cases run against the partner data from SeedPartner. Lookups also
''' store ids such as StateId and DealerId on the object, which the tests read back after the call,
''' and one test repeats the lookups over a hundred rounds on the same object.
''' </summary>
Public Class TemplateGeneratorTests

    Private ReadOnly objTemplate As New Utility.Template_Generator

    ''' <summary>
    ''' Fixes the length limit at 12, the running message at empty, the label at Field and the
    ''' dealer at D21, so each assertion shows only the text that this one value adds.
    ''' </summary>
    Private Function Column(ByVal sType As String, ByVal sValue As String, Optional ByVal sSubType As String = "", Optional ByVal bMandatory As Boolean = False) As String
        Return objTemplate.ValidateColumn(sType, 12, sValue, "", "Field", bMandatory, sSubType, "D21")
    End Function

    ' the returned value, then whether it is valid
    Private Function Runtime(ByVal sType As String, ByVal sData As String, Optional ByVal bIsValid As Boolean = False) As String
        ' The flag changes across the call, so ValidateRuntimeColumnData takes it ByRef; VB
        ' evaluates the left operand first, so the joined string shows the result and then the
        ' flag as the method left it.
        Return objTemplate.ValidateRuntimeColumnData(sType, sData, bIsValid, "21", "Field", "7") & "|" & bIsValid
    End Function

    <Fact>
    Public Sub ValidateColumn_MandatoryLengthAndEmptyValue()
        ' A value of only spaces counts as empty for a mandatory field.
        Assert.Equal("<br> - Field is mandatory field...", Column("varchar", "   ", bMandatory:=True))
        ' An empty value that is not mandatory adds nothing, even with a subtype that would
        ' otherwise be checked.
        Assert.Equal("", Column("int", "  ", "email"))
        ' With length 3 against abcd, the error is appended after the earlier message rather than
        ' replacing it.
        Assert.Equal("earlier<br> - Field has invalid length...", objTemplate.ValidateColumn("varchar", 3, "abcd", "earlier", "Field", False, "", ""))
    End Sub

    <Fact>
    Public Sub ValidateColumn_FormatSubtypes()
        ' Subtype names ignore case: ZipCode and zipcode both select the zip check, and a
        ' five-plus-four zip passes.
        Assert.Equal("", Column("varchar", "12345-6789", "ZipCode"))
        Assert.Equal("<br> - Invalid Field...", Column("varchar", "1234", "zipcode"))
        Assert.Equal("", Column("varchar", "a.b@mail.com", "email"))
        Assert.Equal("<br> - Invalid Field...", Column("varchar", "a.mail.com", "email"))
        ' Digits with a dash pass as a telephone; a leading letter fails.
        Assert.Equal("", Column("varchar", "555-0100", "telephone"))
        Assert.Equal("<br> - Invalid Field...", Column("varchar", "x555", "telephone"))
        ' An unknown subtype gives a fixed message that has no dash and names no field.
        Assert.Equal("<br> Passed Type is not available in your Code", Column("varchar", "red", "colour"))
    End Sub

    <Fact>
    Public Sub ValidateColumn_DataTypes()
        ' Type names ignore case, and int accepts a signed decimal, so the test is numeric rather
        ' than whole-number.
        Assert.Equal("", Column("Int", "-12.5"))
        Assert.Equal("<br> - Field is invalid data type...", Column("int", "12a"))
        ' A date with slashes passes, while the ISO form 2020-01-02 fails.
        Assert.Equal("", Column("date", "1/2/2020"))
        Assert.Equal("<br> - Field is invalid data type...", Column("date", "2020-01-02"))
        ' A varchar holding < is refused as an invalid data type.
        Assert.Equal("<br> - Field is invalid data type...", Column("varchar", "a<b"))
        ' An unknown type gives the same message as an unknown subtype.
        Assert.Equal("<br> Passed Type is not available in your Code", Column("money", "12"))
    End Sub

    <Fact>
    Public Sub ValidateColumn_LookupsSetTheIds()
        SeedPartner()
        ' tx matches the seeded TX row regardless of case, and its id 1 lands in StateId.
        Assert.Equal("", Column("varchar", "tx", "state"))
        Assert.Equal(1, objTemplate.StateId)
        ' d21 resolves to user 21, the USER_DETAIL row whose dealer id is D21.
        Assert.Equal("", Column("varchar", "d21", "dealerid"))
        Assert.Equal(21, objTemplate.DealerId)
        ' The test value puts D21 before 000045, and store 45 of user 21 is STORE_DTL row 7.
        Assert.Equal("", Column("varchar", "d21000045", "storeid"))
        Assert.Equal(7, objTemplate.StoreId)
        ' 1-high joins the priority's sequence number and name with a dash, and matches row 3 for
        ' dealer 21.
        Assert.Equal("", Column("varchar", "1-high", "priority"))
        Assert.Equal(3, objTemplate.PriorityId)
        ' acme matches user 30, whose associated list 5,21 holds 21; Other, whose list is 22,
        ' fails below.
        Assert.Equal("", Column("varchar", "acme", "manufacturer"))
        Assert.Equal(30, objTemplate.ManufacturerId)
        ' P1 is listed for dealers 3,21; S1, listed only for 22, fails below.
        Assert.Equal("", Column("varchar", "P1", "item"))
        Assert.Equal("", Column("varchar", "US", "country"))
        ' A campaign is DMC, a dash and a name seeded in TBL_DMC_GENERATION for dealer 21;
        ' EMC-Spring and a bare DMC fail below.
        Assert.Equal("", Column("varchar", "DMC-Spring", "campaign"))

        ' Each value misses its lookup by one detail: state code, dealer, store number, priority
        ' sequence, maker's dealer list, item's dealer list, country, prefix or missing suffix.
        For Each arrUnknown As String() In {({"ZZ", "state"}), ({"D99", "dealerid"}), ({"D21000046", "storeid"}), ({"2-High", "priority"}),
                                            ({"Other", "manufacturer"}), ({"S1", "item"}), ({"FR", "country"}), ({"EMC-Spring", "campaign"}), ({"DMC", "campaign"})}
            Assert.Equal("<br> - Invalid Field...", Column("varchar", arrUnknown(0), arrUnknown(1)))
        Next
    End Sub

    <Fact>
    Public Sub ValidateRuntimeColumnData_Formats()
        ' Each case gives a runtime type, a value that passes and a value that fails.
        For Each arrCase As String() In {({"name", "O'Brien Co.", "a<b"}), ({"telephone", "555", "x5"}), ({"value", "-1.5", "1e5"}),
                                         ({"address", "12 Main St., #4", "a;b"}), ({"city", "St Louis", "St. Louis"}),
                                         ({"postalcode", "12345", "1234"}), ({"email", "a@b.com", "ab.com"}),
                                         ({"website", "www.b.com", "b.com"}), ({"valid", "1", "x"})}
            ' A passing value comes back unchanged, and the flag turns from False to True.
            Assert.Equal(arrCase(1) & "|True", Runtime(arrCase(0), arrCase(1)))
            ' A failing value returns only "- Invalid Field" and clears a flag that started True.
            Assert.Equal("- Invalid Field|False", Runtime(arrCase(0), arrCase(2), True))
        Next
        ' no check: the data comes back and the flag is left as it was
        Assert.Equal("No Campaign Sent|False", Runtime("campaign", "ABC-Spring"))
        Assert.Equal("memo|False", Runtime("note", "memo"))
        Assert.Equal("|True", Runtime("name", "", True))
    End Sub

    <Fact>
    Public Sub ValidateRuntimeColumnData_Lookups()
        SeedPartner()
        ' state returns the value as typed, while stateid returns the id: " Texas " is trimmed and
        ' matched by name, giving 1.
        Assert.Equal("tx|True", Runtime("state", "tx"))
        ' A failed lookup names its kind, such as State, rather than the field.
        Assert.Equal("- Invalid State|False", Runtime("state", "ZZ", True))
        Assert.Equal("1|True", Runtime("stateid", " Texas "))
        Assert.Equal("- Invalid State|False", Runtime("stateid", "ZZ", True))
        ' Priority matches by name alone or by sequence, dash and name.
        Assert.Equal("3|True", Runtime("priority", "high"))
        Assert.Equal("3|True", Runtime("priority", "1-high"))
        Assert.Equal("- Invalid Priority|False", Runtime("priority", "Low", True))
        ' ann matches the seeded " Ann " of dealer 21, so the match trims and ignores case, yet
        ' the value comes back as given; Bob, also seeded for dealer 21, fails.
        Assert.Equal("ann|True", Runtime("salesperson", "ann"))
        Assert.Equal("- Invalid Sales Person|False", Runtime("salesperson", "Bob", True))
        Assert.Equal("p1|True", Runtime("item", "p1"))
        Assert.Equal("- Invalid Item|False", Runtime("item", "S1", True))
        Assert.Equal("DMC-spring|True", Runtime("campaign", "DMC-spring"))
        ' With the partner seeded, an unknown prefix or a bare DMC gives No Campaign Sent and sets
        ' the flag True, unlike ABC-Spring above.
        Assert.Equal("No Campaign Sent|True", Runtime("campaign", "EVE-spring"))
        Assert.Equal("No Campaign Sent|True", Runtime("campaign", "DMC"))
    End Sub

    ' A page checks an uploaded file cell by cell on one object: each check gives its connection back.
    <Fact>
    Public Sub RowChecks_RunMoreTimesThanThePoolHolds()
        SeedPartner()
        ' Over five hundred calls on one object, each expected to give the same answer as in the
        ' first round.
        For iRow As Integer = 1 To 101
            Assert.Equal("tx|True", Runtime("state", "tx"))
            Assert.Equal("- Invalid Priority|False", Runtime("priority", "Low", True))
            Assert.Equal("Ann|True", Runtime("salesperson", "Ann"))
            Assert.Equal("p1|True", Runtime("item", "p1"))
            Assert.Equal("", Column("varchar", "DMC-Spring", "campaign"))
        Next
    End Sub

    ' Partner D21 (user 21) with store 45, priority 1-High, an employee Ann, item P1 of maker Acme and a DMC campaign.
    Friend Shared Sub SeedPartner()
        ' The first argument names the tables to seed, comma separated, followed by their inserts;
        ' ValidTransactionTests builds on this same data.
        Seed("STATES,USER_DETAIL,STORE_DTL,PRIORITY_MST,ITEM_MST,COUNTRY,TBL_DMC_GENERATION,EMPLOYEE_DTL",
             "INSERT INTO STATES VALUES (1, 'Texas', 'TX', 2)",
             "INSERT INTO USER_DETAIL (USER_ID_PK, USER_NAME, USER_CAT_ID_FK, DEALER_ID, ASSOCIATEDDEALER) VALUES " &
             "(21, 'Bolt Co', 5, 'D21', NULL), (22, 'Cog Co', 5, 'D22', NULL), (30, 'Acme', 13, NULL, '5,21'), (31, 'Other', 13, NULL, '22')",
             "INSERT INTO STORE_DTL VALUES (7, 21, '45', 'Main', 1)",
             "INSERT INTO PRIORITY_MST VALUES (3, 1, 'High', 21), (4, 2, 'Low', 22)",
             "INSERT INTO ITEM_MST (ITEM_ID, ITEM_SHORT, ITEM_DESC, DEALER_IDS, MANUFACTURE_IDS) VALUES (1, 'P1', 'Printer', '3,21', 30), (2, 'S1', 'Scanner', '22', 30)",
             "INSERT INTO COUNTRY VALUES ('US', 'United States')",
             "INSERT INTO TBL_DMC_GENERATION VALUES ('spring', 21)",
             "INSERT INTO EMPLOYEE_DTL VALUES (9, 7, 21, ' Ann ', 1), (10, 8, 21, 'Bob', 1)")
    End Sub

End Class
