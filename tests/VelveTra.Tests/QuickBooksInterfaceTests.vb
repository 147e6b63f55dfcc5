Imports System.Data.Odbc
Imports System.Diagnostics
Imports VelveTra.SystemSettings

''' <summary>
''' Makes a fresh stand-in company file (stubs/QuickBooks/setup.sh) in the folder the tests run in, where the
''' export's connection string opens it.
''' </summary>
Public Class CompanyFile

    ''' <summary>
    ''' The connection string that Query uses, naming the ODBC driver and the company file path it
    ''' opens.
    ''' </summary>
    Public Const ConnectionString As String = "Driver={QODBC Driver for QuickBooks};DFQ=C:\Program Files\Intuit\QuickBooks Enterprise\Example Company QB Enterprise.QBW;OLE DB Services=-2;"

    Public Sub New()
        ' JobFile returns <root>/VelveTra/jobs/<name>, so "../../stubs/QuickBooks/setup.sh" climbs
        ' from jobs to <root>/stubs. The script gets the current directory as its argument.
        Dim lobjStart As New ProcessStartInfo("bash", """" & StandIn.JobFile("../../stubs/QuickBooks/setup.sh") & """ """ & Environment.CurrentDirectory & """")
        lobjStart.UseShellExecute = False
        Dim lobjSetup As Process = Process.Start(lobjStart)
        lobjSetup.WaitForExit()
        ' A non-zero exit throws. As a class fixture, this fails every test in
        ' QuickBooksInterfaceTests before any of them runs.
        If lobjSetup.ExitCode <> 0 Then Throw New Exception("stubs/QuickBooks/setup.sh failed")
    End Sub

    Public Shared Function Query(ByVal tstrSQL As String) As DataTable
        Dim lobjTable As New DataTable
        ' Each query opens its own connection and disposes of it once Fill has loaded the rows.
        Using lobjConnection As New OdbcConnection(ConnectionString)
            Call New OdbcDataAdapter(tstrSQL, lobjConnection).Fill(lobjTable)
        End Using
        Return lobjTable
    End Function

End Class

''' <summary>
''' The export to the accounting program, one test per interface type against the stand-in company file, then the
''' account-code check. One class, so its tests run one at a time on the one company file.
''' </summary>
Public Class QuickBooksInterfaceTests
    Implements IClassFixture(Of CompanyFile)

    ''' <summary>
    ''' Returns the first table of a job file read by StandIn.ReadDataSet.
    ''' </summary>
    Private Shared Function Rows(ByVal tstrName As String) As DataTable
        Return StandIn.ReadDataSet(tstrName).Tables(0)
    End Function

    <Fact>
    Public Sub PurchaseInvoiceLandsAsBillLinesWithTheListIDs()
        ' The test relies on construction alone to write the lines. The second argument chooses
        ' the kind: 1 for bill lines, 2 for invoice lines, 3 for time entries.
        Dim lobjExport As New QuickBooksInterface(Rows("qb-purchase.xml"), 1)

        ' Sorting on FQSaveToCache descending puts the row with 0 in that column last, as the
        ' final assertion checks.
        Dim lobjLines As DataTable = CompanyFile.Query("SELECT * FROM BillItemLine ORDER BY FQSaveToCache DESC")
        Assert.Equal(2, lobjLines.Rows.Count)
        Assert.Equal("80000041-1765000041", lobjLines.Rows(0)("VendorRefListID"))
        Assert.Equal("80000061-1765000061", lobjLines.Rows(0)("APAccountRefListID"))
        Assert.Equal("80000011-1765000011", lobjLines.Rows(0)("ItemLineItemRefListID"))
        ' No Contract column: the line's Customer, or none.
        Assert.Equal("80000001-1765000001", lobjLines.Rows(0)("ItemLineCustomerRefListID"))
        ' A line with no Customer is written with an empty customer ListID.
        Assert.Equal("", lobjLines.Rows(1)("ItemLineCustomerRefListID"))
        ' The bill's DueDate is written in year-month-day form.
        Assert.Equal("2026-12-31", lobjLines.Rows(1)("DueDate"))
        Assert.Equal(412.5, CDbl(lobjLines.Rows(0)("ItemLineCost")))
        Assert.Equal("Plate 10 mm S275", lobjLines.Rows(1)("ItemLineDesc"))
        Assert.Equal(0L, CLng(lobjLines.Rows(1)("FQSaveToCache")))
    End Sub

    <Fact>
    Public Sub SalesInvoiceLandsAsInvoiceLinesWithTheListIDs()
        Dim lobjExport As New QuickBooksInterface(Rows("qb-sales.xml"), 2)

        Dim lobjLines As DataTable = CompanyFile.Query("SELECT * FROM InvoiceLine ORDER BY FQSaveToCache DESC")
        Assert.Equal(2, lobjLines.Rows.Count)
        ' No Contract column: the Customer's ListID.
        Assert.Equal("80000001-1765000001", lobjLines.Rows(1)("CustomerRefListID"))
        Assert.Equal("80000062-1765000062", lobjLines.Rows(1)("ARAccountRefListID"))
        Assert.Equal("80000031-1765000031", lobjLines.Rows(1)("TermsRefListID"))
        Assert.Equal("80000022-1765000022", lobjLines.Rows(1)("InvoiceLineTaxCodeRefListID"))
        Assert.Equal("Portal frames", lobjLines.Rows(0)("InvoiceLineDesc"))
        Assert.Equal("Delivery to site", lobjLines.Rows(1)("InvoiceLineDesc"))
        Assert.Equal(11100.0, CDbl(lobjLines.Rows(0)("InvoiceLineAmount")))
    End Sub

    <Fact>
    Public Sub TimesheetBooksAJobOrACustomer()
        Dim lobjExport As New QuickBooksInterface(Rows("qb-timesheet.xml"), 3)

        ' Ordering by EntityRefListID fixes which of the two time entries is row 0.
        Dim lobjEntries As DataTable = CompanyFile.Query("SELECT * FROM TimeTracking ORDER BY EntityRefListID")
        Assert.Equal(2, lobjEntries.Rows.Count)
        Assert.Equal("80000051-1765000051", lobjEntries.Rows(0)("EntityRefListID"))
        ' One entry is booked to the ListID 80000002-1765000002 and the other to
        ' 80000003-1765000003. Row 1's 240 minutes make four hours.
        Assert.Equal("80000002-1765000002", lobjEntries.Rows(0)("CustomerRefListID"))
        Assert.Equal("80000003-1765000003", lobjEntries.Rows(1)("CustomerRefListID"))
        Assert.Equal(240L, CLng(lobjEntries.Rows(1)("DurationMinutes")))
        Assert.Equal("80000072-1765000072", lobjEntries.Rows(1)("ItemServiceRefListID"))
        Assert.Equal("80000081-1765000081", lobjEntries.Rows(1)("PayrollItemWageRefListID"))
    End Sub

    <Fact>
    Public Sub RowWithoutAccountCodeStopsTheInvoiceWithNothingWritten()
        ' The count taken before is compared with the count after, not with zero, because every
        ' test in the class shares the one company file, and other tests may already have written
        ' bill lines.
        Dim lintBefore As Long = CLng(CompanyFile.Query("SELECT COUNT(*) FROM BillItemLine").Rows(0)(0))

        ' Assert.Throws wants exactly Exception, not a subclass, raised by the constructor itself.
        Dim lobjError As Exception = Assert.Throws(Of Exception)(Sub()
                                                                        Dim lobjExport As New QuickBooksInterface(Rows("qb-noaccount.xml"), 1)
                                                                    End Sub)
        Assert.Equal("Not all the records have an account code", lobjError.Message)
        ' An unchanged count shows that the account-code check rejects the invoice before any line
        ' is written.
        Assert.Equal(lintBefore, CLng(CompanyFile.Query("SELECT COUNT(*) FROM BillItemLine").Rows(0)(0)))
    End Sub

End Class
