Imports System.IO
Imports System.Web.Services.Protocols
Imports VelveTra.Customers
Imports VelveTra.DocumentManagement
Imports VelveTra.SystemSettings
Imports VelveTra.Support
Imports Xunit

''' <summary>
''' The management jobs through the business objects, each against its own database stand-in, then the rules they rest
''' on. One class, so its tests run one at a time (Import's logs are per object type, not per run).
''' </summary>
Public Class ManagementJobTests

    ''' <summary>
    ''' Import writes its duplicates here, one file per object type, so a file left by an earlier
    ''' run would satisfy the log assertions; the import tests delete it first.
    ''' </summary>
    Private Shared ReadOnly DuplicatesLog As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) &
        "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\Import_Customer_Duplicates.xml"

    ''' <summary>
    ''' Inserts the record read from customer.xml in the jobs folder and returns the ID that Insert
    ''' gives back, which the tests use for GetByID, Delete and the user-field calls.
    ''' </summary>
    Private Shared Function InsertCustomer(ByVal tobjCustomer As Customer) As Integer
        Return tobjCustomer.Insert(StandIn.ReadDataSet("customer.xml"))
    End Function

    <Fact>
    Public Sub CustomerIsInsertedReadSearchedUpdatedAndDeleted()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            Dim lintID As Integer = InsertCustomer(lobjCustomer)

            Dim lobjRecord As DataSet = lobjCustomer.GetByID(lintID)
            ' GetByID returns related tables, so the Address row's Contact child rows can be
            ' reached through GetChildRows.
            Assert.Equal("Acme Steel", lobjRecord.Tables("Customer").Rows(0)("Name"))
            Assert.Equal("Sheffield", lobjRecord.Tables("Address").Rows(0)("Town"))
            Assert.Equal("Jo Smith", lobjRecord.Tables("Address").Rows(0).GetChildRows("Contact")(0)("ContactName"))

            ' Search takes an object array: index 0 is the row limit and index 2 the name pattern.
            ' Here "acme*" finds "Acme Steel", so the match ignores case.
            Assert.Equal(1, lobjCustomer.Search(New Object() {10, 0, "acme*"}).Tables("Customer").Rows.Count)
            Assert.Equal(0, lobjCustomer.Search(New Object() {10, 0, "Nobody*"}).Tables("Customer").Rows.Count)

            ' The record under lintID must carry the name from customer-update.xml, as the next
            ' assertion checks.
            lobjCustomer.Update(StandIn.ReadDataSet("customer-update.xml"))
            Assert.Equal("Acme Steel Ltd", lobjCustomer.GetByID(lintID).Tables("Customer").Rows(0)("Name"))

            lobjCustomer.Delete(lintID)
            ' After Delete, the same search that found one row finds none.
            Assert.Equal(0, lobjCustomer.Search(New Object() {10, 0, "acme*"}).Tables("Customer").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ReferenceObjectIsInsertedSearchedAndDeleted()
        Using lobjStandIn As New StandIn
            Dim lobjTaxCode As New TaxCode("tester", lobjStandIn.Url)
            Dim lintID As Integer = lobjTaxCode.Insert(StandIn.ReadDataSet("taxcode.xml"))

            ' A TaxCode's search result comes back in a table named after the object type, just as
            ' a Customer's comes back in a "Customer" table.
            Dim lobjFound As DataTable = lobjTaxCode.Search(New Object() {10, 0, "VAT*"}).Tables("TaxCode")
            Assert.Equal("Standard rate", lobjFound.Rows(0)("Description"))

            lobjTaxCode.Delete(lintID)
            Assert.Equal(0, lobjTaxCode.Search(New Object() {10, 0, "VAT*"}).Tables("TaxCode").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ImportStoresNewRecordsAndLogsTheDuplicate()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            ' The record from customer-update.xml is stored first, so one record in the import
            ' file meets an existing customer and is treated as a duplicate.
            lobjCustomer.Insert(StandIn.ReadDataSet("customer-update.xml"))
            If File.Exists(DuplicatesLog) Then File.Delete(DuplicatesLog)

            Assert.True(lobjCustomer.Import(StandIn.JobFile("customers-import.xml")))

            ' The single record stored beforehand plus the import file's two new records gives 3.
            ' Only the duplicate "Acme Steel Ltd" reaches the log, and Brunel does not.
            Assert.Equal(3, lobjCustomer.Search(New Object() {10, 0, "*"}).Tables("Customer").Rows.Count)
            Assert.Contains("<Name>Acme Steel Ltd</Name>", File.ReadAllText(DuplicatesLog))
            Assert.DoesNotContain("Brunel", File.ReadAllText(DuplicatesLog))
        End Using
    End Sub

    <Fact>
    Public Sub ExportGivesTheStoredRecords()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            Dim lintID As Integer = InsertCustomer(lobjCustomer)

            Dim lobjExport As New Xml.XmlDocument
            lobjExport.LoadXml(lobjCustomer.Export())
            Assert.Equal("Acme Steel", lobjExport.SelectSingleNode("/root/Customer/Name").InnerText)
            Assert.Equal(lintID.ToString, lobjExport.SelectSingleNode("/root/Customer/CustomerID").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub UserFieldsAreSetAndReadBackForARecord()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            Dim lintID As Integer = InsertCustomer(lobjCustomer)
            ' UpdateUserFields defines the fields from userfields.xml. UpdateUserFieldData then
            ' stores values for the record, so it has to come after InsertCustomer has given an
            ' ID.
            lobjCustomer.UpdateUserFields(StandIn.ReadDataSet("userfields.xml"))
            lobjCustomer.UpdateUserFieldData(lintID, StandIn.ReadDataSet("userfield-values.xml"))

            Dim lobjFields As DataTable = lobjCustomer.GetUserFieldData(lintID).Tables("UserFieldData")
            Assert.Equal(2, lobjFields.Rows.Count)
            Assert.Equal("Gate code", lobjFields.Rows(0)("Label"))
            Assert.Equal("4711", lobjFields.Rows(0)("Value"))
            ' Values come back in the "Value" column and are compared as text or after CDbl, so
            ' the numeric field is read as a Double.
            Assert.Equal(25000.0, CDbl(lobjFields.Rows(1)("Value")))

            ' An object that reads its user fields under another alias has its own back for the next call.
            Dim lobjTransfer As New VelveTra.Item.ItemTransfer("tester", lobjStandIn.Url)
            lobjTransfer.GetUserFields()
            Assert.Equal("ItemInventoryTransferObject", lobjTransfer.GetByID(1).DataSetName)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentFileIsStoredAndReadBackByteForByte()
        Using lobjStandIn As New StandIn
            ' A folder named with a fresh GUID keeps parallel or repeated runs apart. The "back"
            ' subfolder receives the file that GetFile writes.
            Dim lstrFolder As String = Path.Combine(Path.GetTempPath(), "document-" & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(Path.Combine(lstrFolder, "back"))
            Dim lbytFile(4999) As Byte
            ' Array bounds 0 to 4999 give 5000 bytes. Seeding Random with 7 makes the content the
            ' same on every run.
            Call New Random(7).NextBytes(lbytFile)
            File.WriteAllBytes(Path.Combine(lstrFolder, "drawing.bin"), lbytFile)
            Dim lobjDocument As New Document("tester", lobjStandIn.Url)

            lobjDocument.InsertFile(5, Path.Combine(lstrFolder, "drawing.bin"))
            ' GetFile returns the path it wrote inside the given folder, so an empty string would
            ' mean nothing came back.
            Dim lstrBack As String = lobjDocument.GetFile(5, Path.Combine(lstrFolder, "back"))

            Assert.NotEqual("", lstrBack)
            Assert.Equal(lbytFile, File.ReadAllBytes(lstrBack))
        End Using
    End Sub

    <Fact>
    Public Sub CustomerIsFoundByItsEDIReference()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            InsertCustomer(lobjCustomer)
            Dim lobjOther As DataSet = StandIn.ReadDataSet("customer.xml")
            ' The second customer gets a different name and EDI reference, so looking up "ACME-01"
            ' must pick out exactly one of two stored records.
            lobjOther.Tables("Customer").Rows(0)("Name") = "Brunel Fabrications"
            lobjOther.Tables("Customer").Rows(0)("EDIReference") = "BRU-07"
            lobjCustomer.Insert(lobjOther)

            Dim lobjFound As DataTable = lobjCustomer.GetByEDIReference("ACME-01").Tables(0)
            Assert.Equal(1, lobjFound.Rows.Count)
            Assert.Equal("Acme Steel", lobjFound.Rows(0)("Name"))
            ' A reference that matches no customer gives an empty table, not an exception.
            Assert.Equal(0, lobjCustomer.GetByEDIReference("ACME-99").Tables(0).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FeedbackIsStoredAndFailsWithItsErrorWhenTheServiceIsDown()
        Using lobjStandIn As New StandIn
            ' UserFeedback posts to the StandIn process's second path on the same port. The
            ' process stores what it receives in FeedbackFolder.
            Dim lobjFeedback As New UserFeedback(lobjStandIn.FeedbackUrl)

            Assert.True(lobjFeedback.SendFeedback("Jo Smith", "Acme Steel", 1, "1.0", "1.0", "Cope list is empty", 0, 0, StandIn.JobFile("taxcode.xml")))
            ' The first submission is stored as 0001.txt with a "comments:" line, and the attached
            ' file as 0001- plus its name, byte for byte.
            Assert.Contains("comments: Cope list is empty", File.ReadAllText(Path.Combine(lobjStandIn.FeedbackFolder, "0001.txt")))
            Assert.Equal(File.ReadAllBytes(StandIn.JobFile("taxcode.xml")), File.ReadAllBytes(Path.Combine(lobjStandIn.FeedbackFolder, "0001-taxcode.xml")))

            ' Stopping the process makes the next send fail. SendFeedback then returns False and
            ' leaves the reason in m_strError instead of throwing.
            lobjStandIn.Stop()
            Assert.False(lobjFeedback.SendFeedback("Jo Smith", "Acme Steel", 1, "1.0", "1.0", "Again", 0, 0, ""))
            Assert.NotEqual("", lobjFeedback.m_strError)
        End Using
    End Sub

    <Fact>
    Public Sub DongleAndLicenceChecksAreRefused()
        Using lobjStandIn As New StandIn
            Dim lobjTools As New SystemTools("tester", lobjStandIn.Url)

            ' Both calls throw, while the overload taking a detail name returns an empty string.
            Assert.ThrowsAny(Of Exception)(Function() lobjTools.ValidateDongleSecurity(1, Guid.NewGuid.ToString))
            Assert.ThrowsAny(Of Exception)(Function() lobjTools.GetLicenceDetails())
            Assert.Equal("", lobjTools.GetLicenceDetails("Users"))
        End Using
    End Sub

    <Fact>
    Public Sub NestingResultIsSavedWithItsEndZoneSetting()
        Using lobjStandIn As New StandIn
            Dim lobjNesting As New ContractManagement.ContractNesting("tester", lobjStandIn.Url)

            ' The 100 passed here shows up in the call log as @GripendZone, with @NonUseEndZone
            ' sent as 0.
            lobjNesting.Insert(ContractManagement.ContractNesting.enuNestSourceType.PrelimListing, 1, "B1", 0, 3, 2.5, 100, True, 1)

            Assert.Contains("@GripendZone=100, @NonUseEndZone=0,", lobjStandIn.Log)
        End Using
    End Sub

    <Fact>
    Public Sub NestingSettingsOfAWorkstationAreReadBackAsLastSaved()
        Using lobjStandIn As New StandIn
            Dim lobjNesting As New Nesting.Nesting("tester", lobjStandIn.Url)
            ' The workstation ID set here goes with every Update and GetByID that follows, so
            ' settings are kept per workstation.
            lobjNesting.ProductionWorkStationID = 5
            Dim lobjSettings As New DataSet("NestingObject")
            ' The DataColumns are untyped, so they hold strings, and GetByID's values are compared
            ' with "3" and "5", not numbers.
            lobjSettings.Tables.Add("Nesting").Columns.AddRange({New DataColumn("NestingID"), New DataColumn("SawBladeThick"), New DataColumn("GripEndZone"), New DataColumn("AngleFillerGap")})
            lobjSettings.Tables(0).Rows.Add(1, DBNull.Value, 100, 2)
            ' Clone copies the schema without the rows, so lobjOther holds only the row for
            ' NestingID 2.
            Dim lobjOther As DataSet = lobjSettings.Clone()
            lobjOther.Tables(0).Rows.Add(2, 4, 90, 5)

            lobjNesting.Update(lobjSettings)                ' adds the workstation column; the blade is left empty
            lobjSettings.Tables(0).Rows(0)("AngleFillerGap") = 3
            lobjNesting.Update(lobjSettings)                ' a later save, the column now there
            ' The second save replaces AngleFillerGap 2 with 3 for the same NestingID.
            Assert.Equal("3", lobjNesting.GetByID(1).Tables(0).Rows(0)("AngleFillerGap"))

            lobjNesting.Update(lobjOther)
            Assert.Equal("5", lobjNesting.GetByID(2).Tables(0).Rows(0)("AngleFillerGap"))
            ' Saving NestingID 2 leaves NestingID 1 as last saved.
            Assert.Equal("3", lobjNesting.GetByID(1).Tables(0).Rows(0)("AngleFillerGap"))
        End Using
    End Sub

    <Fact>
    Public Sub MilestoneInvoiceValueIsSentWithItsCents()
        Using lobjStandIn As New StandIn
            Dim lobjSalesOrderItem As New SalesOrderItem("tester", lobjStandIn.Url)

            lobjSalesOrderItem.InsertContractMilestoneSchedule(1, 2, 1234.56)

            ' The closing parenthesis pins the value as the last parameter, sent as 1234.56 and
            ' not rounded to a whole number.
            Assert.Contains("@ActualInvoiceValue=1234.56)", lobjStandIn.Log)
        End Using
    End Sub

    ' ---- the rules the jobs rest on ----

    <Fact>
    Public Sub SearchSendsItsParametersByPosition()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            InsertCustomer(lobjCustomer)
            lobjCustomer.Insert(StandIn.ReadDataSet("customer.xml"))

            ' DBNull leaves a parameter out; an empty name or extra value goes as "*"; index 3 onward is @p1, @p2 ...
            Assert.Equal(1, lobjCustomer.Search(New Object() {1, DBNull.Value, "", "North", DBNull.Value, ""}).Tables("Customer").Rows.Count)
            ' With {1, DBNull, "", "North", DBNull, ""}, @rows is 1, index 1 is left out, the
            ' empty name goes as "*", "North" becomes @p1, index 4 leaves out @p2, and the empty
            ' index 5 becomes @p3=*. The row limit of 1 caps the result at one of the two stored
            ' customers.
            Assert.Contains("p_obj_Customer_search(@username=tester, @rows=1, @name=*, @p1=North, @p3=*)", lobjStandIn.Log)

            ' Customer.xml was inserted twice, so with every element DBNull only @username is sent
            ' and both rows come back.
            Assert.Equal(2, lobjCustomer.Search(New Object() {DBNull.Value, DBNull.Value, DBNull.Value}).Tables("Customer").Rows.Count)
            Assert.Contains("p_obj_Customer_search(@username=tester) ->", lobjStandIn.Log)

        End Using
    End Sub

    <Fact>
    Public Sub ImportCountsAndLogsWholeBatches()
        Using lobjStandIn As New StandIn
            Dim lobjCustomer As New Customer("tester", lobjStandIn.Url)
            lobjCustomer.Insert(StandIn.ReadDataSet("customer-update.xml"))
            If File.Exists(DuplicatesLog) Then File.Delete(DuplicatesLog)
            Dim lintDuplicateAt As Integer = 0
            Dim lintLastTotal, lintLastSent, lintLastDuplicates As Integer
            ' The handlers keep only the latest arguments, so the assertions below see the values
            ' from the last notification Import raised.
            AddHandler lobjCustomer.ImportXMLEventDuplicateNotification, Sub(n) lintDuplicateAt = n
            AddHandler lobjCustomer.ImportXMLEventNotification, Sub(total, sent, duplicates, failed)
                                                                     lintLastTotal = total
                                                                     lintLastSent = sent
                                                                     lintLastDuplicates = duplicates
                                                                 End Sub

            ' Batches of two: the duplicate's batch (records 1 and 2) is counted once and logged whole; record 3 is stored.
            Assert.True(lobjCustomer.Import(StandIn.JobFile("customers-import.xml"), 2))

            Assert.Equal(2, lintDuplicateAt)
            ' All three records are counted and sent, and one is a duplicate.
            Assert.Equal({3, 3, 1}, {lintLastTotal, lintLastSent, lintLastDuplicates})
            ' Unlike the default run in ImportStoresNewRecordsAndLogsTheDuplicate, a batch of two
            ' carries Brunel, the duplicate's batch partner, into the log.
            Assert.Contains("<Name>Brunel Fabrications</Name>", File.ReadAllText(DuplicatesLog))
            ' The search still finds three customers, the same count as the default-batch import.
            Assert.Equal(3, lobjCustomer.Search(New Object() {10, 0, "*"}).Tables("Customer").Rows.Count)

            ' A path that does not exist in the feedback folder makes Import throw with "Invalid
            ' file format".
            Dim lex As Exception = Assert.ThrowsAny(Of Exception)(Function() lobjCustomer.Import(Path.Combine(lobjStandIn.FeedbackFolder, "missing.xml")))
            Assert.Equal("Invalid file format", lex.Message)

            ' A failed price import says so.
            Dim lobjItem As New VelveTra.Item.Item("tester", lobjStandIn.Url)
            ' ImportUnitPrices reports failure as the string "False", not by throwing.
            Assert.Equal("False", lobjItem.ImportUnitPrices(Path.Combine(lobjStandIn.FeedbackFolder, "missing.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceErrorsAreSplitIntoTheirMessage()
        Using lobjStandIn As New StandIn
            Dim lobjDatabase As New Database("p_obj_Licence_getbyid", lobjStandIn.Url)
            lobjDatabase.Add("@id", 0)

            ' The StandIn process refuses the licence procedure, so Execute with ResultType.Scalar
            ' throws.
            Dim lex As Exception = Assert.ThrowsAny(Of Exception)(Function() lobjDatabase.Execute(Database.ResultType.Scalar))

            Assert.StartsWith("Licence and dongle checks are refused", lex.Message)
            ' The thrown exception keeps the SoapException as its inner exception, and its own
            ' message begins with the fault text.
            Assert.IsAssignableFrom(Of SoapException)(lex.InnerException)
        End Using
    End Sub

End Class
