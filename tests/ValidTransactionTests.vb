''' <summary>
''' Tests ValidTransaction's field checks, which return empty or a short code or message for a bad
''' value. It then tests IsValidTransaction, which gathers those codes over a seeded transaction's
''' contact, company and item rows into one comma-terminated list. The count checks return how many
''' rows match an item, serial number, sales person, store or state. Every test uses one instance,
''' so several cases also show that an earlier call does not change a later result.
''' </summary>
Public Class ValidTransactionTests

    Private ReadOnly objValid As New Utility.ValidTransaction

    <Fact>
    Public Sub FieldChecks_GoodAndBadValues()
        ' Appending "" makes a Nothing result compare equal to an empty string.
        Assert.Equal("", objValid.isvaliddate("12/31/2020") & "")
        ' Month 13 fails while 12/31 passes, so dates are read month first.
        Assert.Equal("date", objValid.isvaliddate("13/01/2020"))
        Assert.Equal("date", objValid.isvaliddate("someday"))
        ' An ISO date also passes.
        Assert.Equal("", objValid.isvaliddate("2020-01-15") & "")
        Assert.Equal("", objValid.isValidPostalCode("02134"))
        Assert.Equal("postal", objValid.isValidPostalCode("1234a"))
        ' A postal code must be five digits: neither shorter nor holding a letter.
        Assert.Equal("postal", objValid.isValidPostalCode("1234"))
        ' A leading dash and a space are accepted in a phone number; parentheses are not.
        Assert.Equal("", objValid.isValidPhone("-555 0100") & "")
        Assert.Equal("<br> - Invalid Telephone", objValid.isValidPhone("(555) 0100"))
        Assert.Equal("", objValid.ISvalidEmail("ann.lee@mail.example.com"))
        Assert.Equal("<br> - Invalid Email", objValid.ISvalidEmail("ann.lee.example.com"))
        Assert.Equal("", objValid.isvalidwebsite("WWW.example.com"))
        Assert.Equal("<br> - Invalid Website", objValid.isvalidwebsite("example.com"))
        ' both are optional
        Assert.Equal("", objValid.ISvalidEmail(""))
        Assert.Equal("", objValid.isvalidwebsite(""))
    End Sub

    <Fact>
    Public Sub IsValidTransaction_CleanAndFaulty()
        TemplateGeneratorTests.SeedPartner()
        Seed("TRAN_CONTACT,TRAN_COMPANY,TRAN_ITEM",
             "INSERT INTO TRAN_CONTACT (TRAN_ID_FK, FIRST_NAME, LAST_NAME, EMAIL, BUSINESS_PHONE, WEBSITE, ROLE_FK) VALUES " &
             "(1, 'Ann', 'Lee', 'ann@mail.com', '555-0100', 'www.mail.com', 2), (2, '', 'Lee', 'ann.mail.com', 'x555', 'mail.com', 0), (3, 'Ann', 'Lee', '', '', '', 2)",
             "INSERT INTO TRAN_COMPANY (TRAN_ID_FK, INVOICE_DATE, INVOICE_NO, SALES_PERSON) VALUES (1, '1/15/2020', 'INV-1', 9), (2, '13/01/2020', '', 8), (3, '2020-01-15', 'INV-3', 8)",
             "INSERT INTO TRAN_ITEM VALUES (1, 'SN1', 'p1', 2), (2, '', 'P1', 0), (2, 'SN2', 'ZZ', 1)")
        ' Transaction 1 is clean for D21 in category 5; with False as the second argument, the two
        ' calls for transaction 2 below show that only the first-name check still runs.
        Assert.Equal("", objValid.IsValidTransaction(1, True, "D21", "5"))
        Assert.Equal("", objValid.IsValidTransaction(1, False, "D21", "5"))
        ' a category without a sales person check counts none, on a used object as on a new one
        Assert.Equal("sPerson,", objValid.IsValidTransaction(1, True, "D21", "3"))
        ' Codes follow the order of the checks; each item code is followed by a number: 0 after
        ' the faults of the row with no serial and quantity 0, and 1 after the unknown item ZZ.
        Assert.Equal("FName,bphone,email,website,role,date,sPerson,invoicenumber,qty,0,Serial,0,Item,1,", objValid.IsValidTransaction(2, True, "D21", "5"))
        Assert.Equal("FName,", objValid.IsValidTransaction(2, False, "D21", "5"))
        ' a date without "/" is checked as a date, and the checks after it still run
        Assert.Equal("sPerson,", objValid.IsValidTransaction(3, True, "D21", "5"))
    End Sub

    <Fact>
    Public Sub CountChecks()
        TemplateGeneratorTests.SeedPartner()
        Seed("ITEM_DETAIL_MST", "INSERT INTO ITEM_DETAIL_MST VALUES (1, 'D21', 'SN1'), (2, 'D21', 'SN2')")
        ' Item numbers are matched regardless of case.
        Assert.Equal(1, objValid.isValidItemNumber("p1"))
        Assert.Equal(0, objValid.isValidItemNumber("ZZ"))
        Assert.Equal(1, objValid.isvalidSerialNumber("SN1", "P1", "D21"))
        ' SN2 is seeded for D21, yet it counts 0 against item P1.
        Assert.Equal(0, objValid.isvalidSerialNumber("SN2", "P1", "D21"))
        Assert.Equal(1, objValid.isValidSalesPerson(9, "5"))
        Assert.Equal(0, objValid.isValidSalesPerson(8, "5"))
        ' a partner's own store, by its full or its bare id
        Assert.Equal(1, objValid.isValidStoreId(" d21000045 ", "5", "", "", "21", "0"))
        Assert.Equal(1, objValid.isValidStoreId("45", "5", "", "", "21", "0"))
        Assert.Equal(0, objValid.isValidStoreId("D21000046", "5", "", "", "21", "0"))
        ' an employee role: the dealer's stores, or the stores of employee pLoginId
        Assert.Equal(1, objValid.isValidStoreId("D21000045", "3", "9", "21", "", "0"))
        ' With category 3, a D21 store is found through dealer D21 or through employee 9's stores;
        ' a D22 store matches neither.
        Assert.Equal(1, objValid.isValidStoreId("D21000045", "3", "10", "D21", "9", "7"))
        Assert.Equal(0, objValid.isValidStoreId("D22000045", "3", "10", "D21", "9", "7"))
        Assert.Equal(1, objValid.isValidState("1"))
        ' isValidState takes a state id, not the state's code.
        Assert.Equal(0, objValid.isValidState("TX"))
        ' a store check counts none for a category and role it does not name, whatever ran before
        Assert.Equal(0, objValid.isValidStoreId("D21000045", "3", "2", "21", "9", "0"))
    End Sub

End Class
