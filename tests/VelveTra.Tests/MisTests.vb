Imports Start

''' <summary>
''' Start.exe mis: a business object built by class name, its method called, the result printed.
''' The tests write to the console, so they run one at a time in the Console collection.
''' </summary>
<Collection("Console")>
Public Class MisTests

    ''' <summary>
    ''' The one-row table SoapResponder sends back. Its "Table" name differs from the "Customer"
    ''' name the printed output is expected to carry.
    ''' </summary>
    Private Shared Function Rows() As DataSet
        Dim lobjDataSet As New DataSet
        Dim lobjTable As DataTable = lobjDataSet.Tables.Add("Table")
        lobjTable.Columns.Add("CustomerID", GetType(Integer))
        lobjTable.Columns.Add("Name", GetType(String))
        lobjTable.Rows.Add(7, "Acme Steel")
        Return lobjDataSet
    End Function

    ''' <summary>Runs mis with the console captured; returns the exit code, standard output and error.</summary>
    Private Shared Function Mis(ByVal tstrConnectString As String, ByRef tstrOut As String, ByRef tstrError As String, ByVal ParamArray tarrArgs() As String) As Integer
        ' Console output goes to StringWriters so the test can read exactly what mis printed.
        Dim lobjOut As New StringWriter, lobjError As New StringWriter
        Dim lobjOldOut As TextWriter = Console.Out, lobjOldError As TextWriter = Console.Error
        Console.SetOut(lobjOut)
        Console.SetError(lobjError)
        Try
            ' The user is "admin" and the feedback URL points at port 1. The connect string picks
            ' the database service, and the return value is the exit code.
            Mis = MisCommand.Run(tarrArgs, "admin", tstrConnectString, "http://localhost:1/CustomerService/")
        Finally
            ' The writers are restored in Finally, so an exception from Run does not leave the
            ' console redirected for later tests in the collection.
            Console.SetOut(lobjOldOut)
            Console.SetError(lobjOldError)
        End Try
        tstrOut = lobjOut.ToString()
        tstrError = lobjError.ToString()
    End Function

    <Fact>
    Public Sub Search_PrintsTheServicesRowsAsXml()
        Dim lstrOut As String = "", lstrError As String = ""
        Using lobjService As New SoapResponder(Rows())
            Assert.Equal(0, Mis(lobjService.Url, lstrOut, lstrError, "Customers.Customer", "Search", "10", "0", ""))
            Dim lstrCall As String = lobjService.Requests.Last()
            ' Each recorded request is the SOAPAction, a space, then the body, so the string
            ' starts with the action.
            Assert.StartsWith("http://tempuri.org/ExecuteUnCompressedDataSet ", lstrCall)
            Assert.Contains("p_obj_Customer_search", lstrCall)
            ' Command-line arguments arrive as strings, so @rows goes with Type="String". The
            ' empty name argument is left out entirely, as the next assertion checks.
            Assert.Contains("Name=""@rows"" Type=""String"" Value=""10""", lstrCall.Replace("&quot;", """"))
            Assert.DoesNotContain("@name", lstrCall)
        End Using
        Dim lobjPrinted As New DataSet
        ' The printed XML reads back as a DataSet named "Customer" with a "Customer" table.
        lobjPrinted.ReadXml(New StringReader(lstrOut))
        Assert.Equal("Customer", lobjPrinted.DataSetName)
        Assert.Equal("Acme Steel", lobjPrinted.Tables("Customer").Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub NoService_IsOneLineErrorAndExit1()
        Dim lstrOut As String = "", lstrError As String = ""
        ' FreePort gives a port with nothing listening, so the call cannot connect. That is exit
        ' code 1, one line on standard error, and nothing on standard output.
        Dim lstrUrl As String = "http://localhost:" & SoapResponder.FreePort() & "/BrivoRixRemoteConnection.asmx"
        Assert.Equal(1, Mis(lstrUrl, lstrOut, lstrError, "Customer", "Search", "10", "0", ""))
        Assert.Equal(1, lstrError.TrimEnd().Split(ControlChars.Lf).Length)
        Assert.Equal("", lstrOut)
    End Sub

    <Theory>
    <InlineData("NoSuchClass", "Search")>
    <InlineData("Customer", "NoSuchMethod")>
    <InlineData("Customer", "GetByID")>
    <InlineData("Customer", "GetByID", "x")>
    <InlineData("ContractListing", "Insert")>
    Public Sub UsageFaults_AreOneLineAndExit2(ByVal ParamArray tarrArgs() As String)
        Dim lstrOut As String = "", lstrError As String = ""
        ' Each case is a fault in the command line: an unknown class or method, GetByID with no ID
        ' or with "x", or ContractListing with Insert. Each exits with 2 and one error line.
        Assert.Equal(2, Mis("http://localhost:1/", lstrOut, lstrError, tarrArgs))
        Assert.Equal(1, lstrError.TrimEnd().Split(ControlChars.Lf).Length)
    End Sub

End Class
