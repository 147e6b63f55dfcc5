' Exports the rows of a DataTable into a QuickBooks company file through an ODBC driver, as bill
' lines, invoice lines or time entries. All the work happens in the constructor. It opens one
' connection held in a field, checks that bill and invoice rows carry an account code, and then
' passes control to CreateDocument, which inserts one record per row. Each insert turns the names
' held in a row into record ListIDs through small lookup functions that share the same open
' connection. Any lookup or insert error propagates out of the constructor, and its Finally block
' closes the connection whether the export finished or failed.
Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace SystemSettings
    ''' <summary>
    ''' The class has no public members besides the constructor, so each export is a single New
    ''' call, and the instance holds nothing useful afterwards.
    ''' </summary>
    Public Class QuickBooksInterface

        ''' <summary>
        ''' Values 1 to 3 match the Integer the caller passes in. Any other number skips the
        ''' timesheet exemption, so the account-code check still runs. It then reaches
        ''' CreateDocument, where no Case matches and nothing is inserted.
        ''' </summary>
        Private Enum enuInterfaceType
            PurchaseInvoice = 1
            SalesInvoice = 2
            Timesheets = 3
        End Enum

        ''' <summary>
        ''' ConnectToQuickBooks opens this connection, and every lookup and insert runs on it. The
        ''' constructor closes it and sets it back to Nothing, so the lookups only work while
        ''' construction is in progress.
        ''' </summary>
        Private m_cnQuickBooks As OdbcConnection = Nothing
        ''' <summary>
        ''' Holds the rows to export. Which columns are read depends on the interface type: for
        ''' example Supplier and DueDate for bills, the billing and delivery address columns for
        ''' invoices, and FirstName and Minutes for timesheets.
        ''' </summary>
        Private m_dtDataToExport As DataTable

        ''' <summary>
        ''' The steps must run in this order. The connection has to be open before any lookup runs.
        ''' The account-code check comes before CreateDocument, so a set of bills or invoices with a
        ''' missing code writes nothing at all.
        ''' </summary>
        Public Sub New(ByVal pDataToExport As DataTable, ByVal pInterfaceType As Integer)
            Try
                m_dtDataToExport = pDataToExport
                Me.ConnectToQuickBooks()
                ' The timesheet insert never reads AccountCode, so only bills and invoices go
                ' through the check.
                If pInterfaceType <> enuInterfaceType.Timesheets Then
                    If Me.CheckRecordsWillExport() = False Then
                        Throw New Exception("Not all the records have an account code")
                    End If
                End If

                ' The Integer is converted to the enum here. Rows are written one at a time, so an
                ' error part way through leaves the earlier inserts already sent to the driver.
                Me.CreateDocument(pInterfaceType)
            Catch ex As Exception
                Throw ex
            Finally
                ' This runs on both success and failure, so a bad name found mid-export still
                ' closes the connection. The IsNothing test covers the case where building the
                ' connection object itself failed.
                If IsNothing(m_cnQuickBooks) = False Then m_cnQuickBooks.Close()
                m_cnQuickBooks = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Returns the ListID of the first Customer record whose Name equals pCustomer exactly.
        ''' Plain customer references use it, and so does GetJobListID when it looks up a job's
        ''' parent.
        ''' </summary>
        Private Function GetCustomerListID(ByVal pCustomer As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Customer WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmCustomer As New OdbcParameter("@Customer", pCustomer)
                cmLookup.Parameters.Add(pmCustomer)

                Dim drCustomer As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                ' When no row matches, this throws. The Catch then replaces that error, and any
                ' driver error, with one message naming the customer, so callers see the same text
                ' whether the name is unknown or the query failed.
                If drCustomer.Read = False Then Throw New Exception("Invalid Customer - " & pCustomer)
                strReturnValue = drCustomer.GetString(0)
                drCustomer.Close()
                drCustomer = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Customer - " & pCustomer)
            End Try
        End Function

        ''' <summary>
        ''' Matches Item on FullName rather than Name, so the value passed must be the item's full
        ''' name as stored in that column. Bill and invoice lines pass their LineType column here.
        ''' </summary>
        Private Function GetLineItemListID(ByVal pLineType As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Item WHERE FullName = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmLineItem As New OdbcParameter("@LineItem", pLineType)
                cmLookup.Parameters.Add(pmLineItem)

                Dim drLineItem As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                ' Like the other lookups, only column 0 of the first matching row is returned; any
                ' further matches are ignored.
                If drLineItem.Read = False Then Throw New Exception("Invalid Line Item")
                strReturnValue = drLineItem.GetString(0)
                drLineItem.Close()
                drLineItem = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Line Item - " & pLineType)
            End Try

        End Function

        ''' <summary>
        ''' Resolves a tax code name to its ListID. Both bill and invoice lines pass the row's
        ''' TaxCode column.
        ''' </summary>
        Private Function GetItemTaxCodeListID(ByVal pTaxCode As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM TaxCode WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmTaxCode As New OdbcParameter("@TaxCode", pTaxCode)
                cmLookup.Parameters.Add(pmTaxCode)

                Dim drTaxCode As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drTaxCode.Read = False Then Throw New Exception("Invalid Item Tax Code")
                strReturnValue = drTaxCode.GetString(0)
                drTaxCode.Close()
                drTaxCode = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Item Tax Code - " & pTaxCode)
            End Try
        End Function

        ''' <summary>
        ''' Resolves a payment terms name. The message thrown inside is always replaced by the
        ''' Catch, so callers see "Invalid Payment Terms - " followed by the name.
        ''' </summary>
        Private Function GetPaymentTermsListID(ByVal pTerms As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Terms WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmTerms As New OdbcParameter("@Terms", pTerms)
                cmLookup.Parameters.Add(pmTerms)

                Dim drTerms As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drTerms.Read = False Then Throw New Exception("Invalid Terms")
                strReturnValue = drTerms.GetString(0)
                drTerms.Close()
                drTerms = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Payment Terms - " & pTerms)
            End Try
        End Function

        ''' <summary>
        ''' Suppliers are read from the Vendor table, and bill lines take their VendorRefListID from
        ''' here.
        ''' </summary>
        Private Function GetSupplierListID(ByVal pSupplier As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Vendor WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmSupplier As New OdbcParameter("@Supplier", pSupplier)
                cmLookup.Parameters.Add(pmSupplier)

                Dim drSupplier As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drSupplier.Read = False Then Throw New Exception("Invalid Supplier/Vendor - " & pSupplier)
                strReturnValue = drSupplier.GetString(0)
                drSupplier.Close()
                drSupplier = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Supplier/Vendor - " & pSupplier)
            End Try
        End Function

        ''' <summary>
        ''' The employee is matched on the first and last name joined by a single space. For
        ''' example, first name "Ann" and last name "Lee" are looked up as "Ann Lee", so a stored
        ''' name with a middle part or different spacing will not match.
        ''' </summary>
        Private Function GetEmployeeListID(ByVal pFirstName As String, ByVal pLastName As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                Dim strFullName As String = pFirstName & " " & pLastName
                strSQLStatement = "SELECT ListID FROM Employee WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmEmployee As New OdbcParameter("@Employee", strFullName)
                cmLookup.Parameters.Add(pmEmployee)

                Dim drEmployee As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drEmployee.Read = False Then Throw New Exception("Invalid Employee - " & pFirstName & " " & pLastName)
                strReturnValue = drEmployee.GetString(0)
                drEmployee.Close()
                drEmployee = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Employee - " & pFirstName & " " & pLastName)
            End Try
        End Function

        ''' <summary>
        ''' Looks up Account by Name. Bills use it for their AP account and invoices for their AR
        ''' account, and both take the name from the row's AccountCode column.
        ''' </summary>
        Private Function GetAccountCodesListID(ByVal pAccountCode As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Account WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmAccountCode As New OdbcParameter("@AccountCode", pAccountCode)
                cmLookup.Parameters.Add(pmAccountCode)

                Dim drAccountCode As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drAccountCode.Read = False Then Throw New Exception("Invalid Account Code")
                strReturnValue = drAccountCode.GetString(0)
                drAccountCode.Close()
                drAccountCode = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Account Code - " & pAccountCode)
            End Try

        End Function

        ''' <summary>
        ''' Matches ItemService on name alone. pServiceType is accepted, but it takes no part in the
        ''' query.
        ''' </summary>
        Private Function GetItemServiceListID(ByVal pServiceName As String, ByVal pServiceType As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM ItemService WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmItemService As New OdbcParameter("@ItemService", pServiceName)
                cmLookup.Parameters.Add(pmItemService)

                Dim drItemService As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                Dim strServiceType As String = String.Empty
                If drItemService.Read = False Then Throw New Exception("Invalid Service - " & pServiceName)
                strReturnValue = drItemService.GetString(0)
                drItemService.Close()
                drItemService = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Service - " & pServiceName)
            End Try
        End Function

        ''' <summary>
        ''' A job is stored as a Customer record whose ParentRefListID points to its customer. So
        ''' the customer is resolved first, and the job is then matched by name under that parent.
        ''' For example, contract "Phase 2" under customer "North Site" finds the Customer row named
        ''' "Phase 2" whose parent is the ListID of "North Site". A failure in either step surfaces
        ''' as "Invalid Contract".
        ''' </summary>
        Private Function GetJobListID(ByVal pContractName As String, ByVal pCustomerName As String) As String
            Try
                Dim strCustomerListID As String = Me.GetCustomerListID(pCustomerName)
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM Customer WHERE Name = ? AND ParentRefListID = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmContract As New OdbcParameter("@Contract", pContractName)
                Dim pmCustomer As New OdbcParameter("@Customer", strCustomerListID)
                ' ODBC binds parameters by position, not by name, so the contract must be added
                ' before the customer to match the order of the two ? marks.
                cmLookup.Parameters.Add(pmContract)
                cmLookup.Parameters.Add(pmCustomer)

                Dim drCustomer As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drCustomer.Read = False Then Throw New Exception("Invalid Contract - " & pContractName)
                strReturnValue = drCustomer.GetString(0)
                drCustomer.Close()
                drCustomer = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Contract - " & pContractName)
            End Try

        End Function

        ''' <summary>
        ''' Only wage payroll items are searched. The timesheet insert always passes the fixed name
        ''' "Hourly Pay".
        ''' </summary>
        Private Function GetPayrollItemListID(ByVal pPayrollItem As String) As String
            Try
                Dim strSQLStatement As String = String.Empty
                strSQLStatement = "SELECT ListID FROM PayrollItemWage WHERE Name = ?"
                Dim cmLookup As OdbcCommand = New OdbcCommand(strSQLStatement, m_cnQuickBooks)
                Dim pmPayrollItem As New OdbcParameter("@PayrollItem", pPayrollItem)
                cmLookup.Parameters.Add(pmPayrollItem)

                Dim drPayrollItem As OdbcDataReader = cmLookup.ExecuteReader
                Dim strReturnValue As String = String.Empty
                If drPayrollItem.Read = False Then Throw New Exception("Invalid Payroll Item")
                strReturnValue = drPayrollItem.GetString(0)
                drPayrollItem.Close()
                drPayrollItem = Nothing

                Return strReturnValue
            Catch ex As Exception
                Throw New Exception("Invalid Payroll Item - " & pPayrollItem)
            End Try

        End Function

        ''' <summary>
        ''' The driver name and company file are fixed in this string, so exporting to a different
        ''' company file means changing it here. A failure to open propagates to the constructor
        ''' before any rows are checked.
        ''' </summary>
        Private Sub ConnectToQuickBooks()
            Try
                Dim strConnectionString As String = String.Empty
                strConnectionString = "Driver={QODBC Driver for QuickBooks};"
                strConnectionString += "DFQ=C:\Program Files\Intuit\QuickBooks Enterprise\Example Company QB Enterprise.QBW;"
                strConnectionString += "OLE DB Services=-2;"

                m_cnQuickBooks = New OdbcConnection(strConnectionString)
                m_cnQuickBooks.Open()

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns False at the first row whose AccountCode is null. Any exception, such as the
        ''' AccountCode column being absent, also returns False, and the constructor reports both
        ''' cases as missing account codes. An empty table returns True.
        ''' </summary>
        Private Function CheckRecordsWillExport() As Boolean
            Try
                For Each drExportRecord As DataRow In m_dtDataToExport.Rows
                    'Check each record that will be exported has an account code associated with it
                    If IsDBNull(drExportRecord("AccountCode")) = True Then Return False
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each branch loops over the rows, builds a fresh INSERT for each one, and runs it on a
        ''' command object reused across rows. Every lookup for a row runs before that row executes,
        ''' so an unknown name stops the loop at that row and leaves the later rows unsent.
        ''' </summary>
        Private Sub CreateDocument(ByVal pInterfaceTypeID As enuInterfaceType)
            Dim strSQLStatement As String = String.Empty
            Dim cmAddTimesheet As New OdbcCommand
            ' A 1-based row counter used to spot the last row for FQSaveToCache. Only the bill and
            ' invoice loops advance it.
            Dim i As Integer = 1
            Dim cmAddItem As New OdbcCommand
            Dim cmAddInvoiceLine As New OdbcCommand
            ' These are declared outside the loops and reassigned for every row. The branch that
            ' builds the row's parameters always sets each one before it is used.
            Dim pmCustomer As OdbcParameter = Nothing
            Dim pmFQSaveToCache As OdbcParameter = Nothing
            Dim pmInvoiceLineDesc As OdbcParameter = Nothing

            Try

                Select Case pInterfaceTypeID
                    Case enuInterfaceType.PurchaseInvoice
                        ' Each row becomes one bill line. ListIDs, dates and numbers are written
                        ' straight into the SQL text. RefNumber, Memo and the line description are
                        ' ? parameters, added later in that same order.
                        For Each drPurchaseInvoice As DataRow In m_dtDataToExport.Rows
                            strSQLStatement = "INSERT INTO BillItemLine("
                            strSQLStatement &= "VendorRefListID,"
                            strSQLStatement &= "APAccountRefListID,"
                            strSQLStatement &= "TxnDate,"
                            strSQLStatement &= "DueDate,"
                            strSQLStatement &= "RefNumber,"
                            strSQLStatement &= "TermsRefListID,"
                            strSQLStatement &= "Memo,"
                            strSQLStatement &= "ItemLineItemRefListID,"
                            strSQLStatement &= "ItemLineDesc,"
                            strSQLStatement &= "ItemLineQuantity,"
                            strSQLStatement &= "ItemLineCost,"
                            strSQLStatement &= "ItemLineAmount,"
                            strSQLStatement &= "ItemLineCustomerRefListID,"
                            strSQLStatement &= "ItemLineTaxCodeRefListID,"
                            strSQLStatement &= "ExchangeRate,"
                            strSQLStatement &= "FQSaveToCache) "
                            strSQLStatement &= "VALUES ("
                            ' Each ListID is wrapped in single quotes as a text literal. The
                            ' lookup runs while the statement is being built, so an unknown
                            ' supplier aborts the row before anything executes.
                            strSQLStatement &= "'" & Me.GetSupplierListID(drPurchaseInvoice("Supplier")) & "',"
                            strSQLStatement &= "'" & Me.GetAccountCodesListID(drPurchaseInvoice("AccountCode")) & "',"
                            ' The cell is parsed with DateTime.Parse under the current culture and
                            ' written as an ODBC date escape in the form {d'yyyy-MM-dd'}. A cell
                            ' that will not parse throws here.
                            strSQLStatement &= "{d'" & Format(DateTime.Parse(drPurchaseInvoice("InvoiceDate")), "yyyy-MM-dd") & "'},"
                            strSQLStatement &= "{d'" & Format(DateTime.Parse(drPurchaseInvoice("DueDate")), "yyyy-MM-dd") & "'},"
                            strSQLStatement &= "?,"
                            ' The Name column becomes the bill's reference number and Notes
                            ' becomes its memo. ToString turns a null cell into an empty string.
                            Dim pmRefNumber As New OdbcParameter("@RefNumber", drPurchaseInvoice("Name").ToString())
                            strSQLStatement &= "'" & Me.GetPaymentTermsListID(drPurchaseInvoice("PaymentTerms")) & "',"
                            strSQLStatement &= "?,"
                            Dim pmMemo As New OdbcParameter("@Memo", drPurchaseInvoice("Notes").ToString())
                            strSQLStatement &= "'" & Me.GetLineItemListID(drPurchaseInvoice("LineType")) & "',"

                            Dim pmItemLineDesc As OdbcParameter
                            strSQLStatement &= "?,"
                            ' Bill lines use ItemDescription and fall back to ItemName only when
                            ' the description is null.
                            If IsDBNull(drPurchaseInvoice("ItemDescription")) Then
                                pmItemLineDesc = New OdbcParameter("@ItemLineDesc", drPurchaseInvoice("ItemName").ToString())
                            Else
                                pmItemLineDesc = New OdbcParameter("@ItemLineDesc", drPurchaseInvoice("ItemDescription").ToString())
                            End If

                            ' Quantity is appended in its default text form. Rate and Value are
                            ' rounded to two decimals, so 12.5 becomes 12.50 and 3.456 becomes
                            ' 3.46.
                            strSQLStatement += drPurchaseInvoice("Quantity") & ","
                            strSQLStatement &= Format(drPurchaseInvoice("Rate"), "0.00") & ","
                            strSQLStatement &= Format(drPurchaseInvoice("Value"), "0.00") & ","

                                ' The Contract column is optional in the table. Only when it
                                ' exists and is non-null is the line tied to a job. Otherwise a
                                ' non-null Customer gives the customer ListID, and when both are
                                ' null the column gets an empty string literal.
                                If IsNothing(m_dtDataToExport.Columns("Contract")) = False AndAlso IsDBNull(drPurchaseInvoice("Contract")) = False Then
                                    'If contractName is not null then it's a job
                                    strSQLStatement &= "'" & Me.GetJobListID(drPurchaseInvoice("Contract"), drPurchaseInvoice("Customer")) & "',"
                                ElseIf IsDBNull(drPurchaseInvoice("Customer")) = False Then
                                    'contractName is null  we've got a customer
                                    strSQLStatement &= "'" & GetCustomerListID(drPurchaseInvoice("Customer")) & "',"
                                Else
                                    'No Contract or Customer
                                    strSQLStatement &= "'',"
                                End If

                            strSQLStatement &= "'" & Me.GetItemTaxCodeListID(drPurchaseInvoice("TaxCode")) & "',"
                            strSQLStatement += drPurchaseInvoice("ExchangeRate") & ","
                            ' FQSaveToCache is 1 for every row except the last, which gets 0. With
                            ' three rows, i runs 1, 2, 3, so rows 1 and 2 send 1 and row 3 sends
                            ' 0. The driver caches the lines marked 1 and writes them as one
                            ' document when the line marked 0 arrives.
                            If m_dtDataToExport.Rows.Count = i Then
                                strSQLStatement &= "0)"
                            Else
                                strSQLStatement &= "1)"
                            End If

                            ' The same command is reused for every row with new text. Clear
                            ' removes the previous row's parameters before this row's three are
                            ' added in marker order.
                            With cmAddItem
                                .Connection = m_cnQuickBooks
                                .CommandText = strSQLStatement
                                .Parameters.Clear()
                                .Parameters.AddRange(New OdbcParameter() {pmRefNumber, pmMemo, pmItemLineDesc})
                                .ExecuteNonQuery()
                            End With

                            i += 1
                        Next
                        cmAddItem = Nothing
                    Case enuInterfaceType.SalesInvoice
                        ' Each row becomes one invoice line. Unlike the bill branch, every value,
                        ' including ListIDs and dates, is a ? parameter. The 26 markers match the
                        ' 26 columns listed.
                        For Each drSalesInvoice As DataRow In m_dtDataToExport.Rows
                            strSQLStatement = "INSERT INTO InvoiceLine ("
                            strSQLStatement &= "CustomerRefListID,"
                            strSQLStatement &= "ARAccountRefListID,"
                            strSQLStatement &= "TxnDate,"
                            strSQLStatement &= "RefNumber,"
                            strSQLStatement &= "BillAddressAddr1,"
                            strSQLStatement &= "BillAddressAddr2,"
                            strSQLStatement &= "BillAddressAddr3,"
                            strSQLStatement &= "BillAddressAddr4,"
                            strSQLStatement &= "BillAddressPostalCode,"
                            strSQLStatement &= "ShipAddressAddr1,"
                            strSQLStatement &= "ShipAddressAddr2,"
                            strSQLStatement &= "ShipAddressAddr3,"
                            strSQLStatement &= "ShipAddressAddr4,"
                            strSQLStatement &= "ShipAddressPostalCode,"
                            strSQLStatement &= "PONumber,"
                            strSQLStatement &= "TermsRefListID,"
                            strSQLStatement &= "ShipDate,"
                            strSQLStatement &= "Memo,"
                            strSQLStatement &= "InvoiceLineItemRefListID,"
                            strSQLStatement &= "InvoiceLineTaxCodeRefListID,"
                            strSQLStatement &= "InvoiceLineDesc,"
                            strSQLStatement &= "InvoiceLineQuantity,"
                            strSQLStatement &= "InvoiceLineRate,"
                            strSQLStatement &= "InvoiceLineAmount,"
                            strSQLStatement &= "ExchangeRate,"
                            strSQLStatement &= "FQSaveToCache) "
                            strSQLStatement &= "VALUES("
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?,"
                            strSQLStatement &= "?)"
                                ' A job takes priority when the optional Contract column holds a
                                ' value. With no contract, the Customer cell must resolve, because
                                ' this branch has no empty fallback.
                                If IsNothing(m_dtDataToExport.Columns("Contract")) = False AndAlso IsDBNull(drSalesInvoice("Contract")) = False Then
                                    'If contractName is not null then it's a job
                                    pmCustomer = New OdbcParameter("@Customer", Me.GetJobListID(drSalesInvoice("Contract"), drSalesInvoice("Customer")))
                                Else
                                    pmCustomer = New OdbcParameter("@Customer", GetCustomerListID(drSalesInvoice("Customer")))
                                End If

                            Dim pmARAccountRefListID As New OdbcParameter("@ARAccountRefListID", Me.GetAccountCodesListID(drSalesInvoice("AccountCode")))
                            ' The date is passed as a parameter whose value is the escape text
                            ' {d'yyyy-MM-dd'}, not as a DateTime value.
                            Dim pmTxnDate As New OdbcParameter("@TxnDate", "{d'" & Format(DateTime.Parse(drSalesInvoice("InvoiceDate")), "yyyy-MM-dd") & "'}")

                            ' Reference, address, PO number and memo cells are passed as they are,
                            ' so a null cell is sent as DBNull rather than as empty text.
                            Dim pmRefNumber As New OdbcParameter("@RefNumber", drSalesInvoice("Name"))
                            Dim pmBillAddressAddr1 As New OdbcParameter("@BillAddressAddr1", drSalesInvoice("CustomerBillingAddressLine1"))
                            Dim pmBillAddressAddr2 As New OdbcParameter("@BillAddressAddr2", drSalesInvoice("CustomerBillingAddressLine2"))
                            Dim pmBillAddressAddr3 As New OdbcParameter("@BillAddressAddr3", drSalesInvoice("CustomerBillingAddressLine3"))
                            Dim pmBillAddressAddr4 As New OdbcParameter("@BillAddressAddr4", drSalesInvoice("CustomerBillingAddressLine4"))
                            Dim pmBillAddressPostalCode As New OdbcParameter("@BillAddressPostalCode", drSalesInvoice("CustomerBillingAddressPostCode"))

                            Dim pmShipAddressAddr1 As New OdbcParameter("@ShipAddressAddr1", drSalesInvoice("CustomerDeliveryAddressLine1"))
                            Dim pmShipAddressAddr2 As New OdbcParameter("@ShipAddressAddr2", drSalesInvoice("CustomerDeliveryAddressLine2"))
                            Dim pmShipAddressAddr3 As New OdbcParameter("@ShipAddressAddr3", drSalesInvoice("CustomerDeliveryAddressLine3"))
                            Dim pmShipAddressAddr4 As New OdbcParameter("@ShipAddressAddr4", drSalesInvoice("CustomerDeliveryAddressLine4"))
                            Dim pmShipAddressPostalCode As New OdbcParameter("@ShipAddressPostalCode", drSalesInvoice("CustomerDeliveryAddressPostCode"))

                            Dim pmPONumber As New OdbcParameter("@PONumber", drSalesInvoice("PONumber"))
                            Dim pmTermsRefListID As New OdbcParameter("@TermsRefListID", Me.GetPaymentTermsListID(drSalesInvoice("PaymentTerms")))
                            ' The ship date is taken from the PaymentDueBy column and formatted
                            ' the same way as the invoice date.
                            Dim pmShipDate As New OdbcParameter("@ShipDate", "{d'" & Format(DateTime.Parse(drSalesInvoice("PaymentDueBy")), "yyyy-MM-dd") & "'}")
                            Dim pmMemo As New OdbcParameter("@Memo", drSalesInvoice("Notes"))
                            Dim pmInvoiceLineItemRefListID As New OdbcParameter("@InvoiceLineItemRefListID", Me.GetLineItemListID(drSalesInvoice("LineType")))
                            Dim pmInvoiceLineTaxCodeRefListID As New OdbcParameter("@InvoiceLineTaxCodeRefListID", Me.GetItemTaxCodeListID(drSalesInvoice("TaxCode")))
                            ' Invoice lines prefer ItemName and use ItemDescription only when the
                            ' name is null.
                            If IsDBNull(drSalesInvoice("ItemName")) Then
                                pmInvoiceLineDesc = New OdbcParameter("@InvoiceLineDesc", drSalesInvoice("ItemDescription"))
                            Else
                                pmInvoiceLineDesc = New OdbcParameter("@InvoiceLineDesc", drSalesInvoice("ItemName"))
                            End If

                            Dim pmInvoiceLineQuantity As New OdbcParameter("@InvoiceLineQuantity", drSalesInvoice("Quantity"))
                            ' Rate and Amount are rounded to two decimals and sent as text.
                            ' Quantity and ExchangeRate are sent exactly as stored in the row.
                            Dim pmInvoiceLineRate As New OdbcParameter("@InvoiceLineRate", Format(drSalesInvoice("Rate"), "0.00"))
                            Dim pmInvoiceLineAmount As New OdbcParameter("@InvoiceLineAmount", Format(drSalesInvoice("Value"), "0.00"))
                            Dim pmExchangeRate As New OdbcParameter("@ExchangeRate", drSalesInvoice("ExchangeRate"))
                            '@FQSaveToCache 
                            If m_dtDataToExport.Rows.Count = i Then
                                pmFQSaveToCache = New OdbcParameter("@FQSaveToCache", 0)
                            Else
                                pmFQSaveToCache = New OdbcParameter("@FQSaveToCache", 1)
                            End If

                            With cmAddInvoiceLine
                                .Connection = m_cnQuickBooks
                                .CommandText = strSQLStatement
                                .Parameters.Clear()
                                ' The three batches of 9, 9 and 8 parameters must follow the
                                ' column list exactly, because the names given to the parameters
                                ' play no part in binding.
                                .Parameters.AddRange(New OdbcParameter() {pmCustomer, pmARAccountRefListID, pmTxnDate, pmRefNumber, pmBillAddressAddr1, pmBillAddressAddr2, pmBillAddressAddr3, pmBillAddressAddr4, pmBillAddressPostalCode})
                                .Parameters.AddRange(New OdbcParameter() {pmShipAddressAddr1, pmShipAddressAddr2, pmShipAddressAddr3, pmShipAddressAddr4, pmShipAddressPostalCode, pmPONumber, pmTermsRefListID, pmShipDate, pmMemo})
                                .Parameters.AddRange(New OdbcParameter() {pmInvoiceLineItemRefListID, pmInvoiceLineTaxCodeRefListID, pmInvoiceLineDesc, pmInvoiceLineQuantity, pmInvoiceLineRate, pmInvoiceLineAmount, pmExchangeRate, pmFQSaveToCache})

                                .ExecuteNonQuery()
                            End With

                            i += 1
                        Next
                        cmAddInvoiceLine = Nothing
                    Case enuInterfaceType.Timesheets
                        ' Each row becomes one time entry with six positional parameters. This
                        ' branch reads the Contract column directly, so the table must contain it,
                        ' and it does not use the row counter.
                        For Each drTimesheets As DataRow In m_dtDataToExport.Rows
                            strSQLStatement = "INSERT INTO TimeTracking (EntityRefListID,DurationMinutes,TxnDate,CustomerRefListID,ItemServiceRefListID,PayrollItemWageRefListID) VALUES (?,?,?,?,?,?)"
                            ' The employee is resolved from FirstName and LastName. A row whose
                            ' name does not match stops the export at that row.
                            Dim pmEmployee As New OdbcParameter("@EntityRefListID", GetEmployeeListID(drTimesheets("FirstName"), drTimesheets("LastName")))
                            ' Minutes are rounded to a whole number before sending, so 90.4
                            ' becomes 90 and 90.6 becomes 91.
                            Dim pmMinutes As New OdbcParameter("@Minutes", Format(drTimesheets("Minutes"), "0"))
                            Dim pmTimesheetDate As New OdbcParameter("@Date", "{d'" & Format(DateTime.Parse(drTimesheets("TimesheetDate")), "yyyy-MM-dd") & "'}")
                            ' A null contract books the time to the plain customer. Otherwise it
                            ' goes to the job under that customer.
                            If IsDBNull(drTimesheets("Contract")) Then
                                pmCustomer = New OdbcParameter("@CustomerRefListID", Me.GetCustomerListID(drTimesheets("Customer")))
                            Else
                                pmCustomer = New OdbcParameter("@CustomerRefListID", Me.GetJobListID(drTimesheets("Contract"), drTimesheets("Customer")))
                            End If
                            Dim pmItemService As New OdbcParameter("@ItemServiceRefListID", Me.GetItemServiceListID(drTimesheets("Service"), drTimesheets("ServiceType")))
                            ' Every entry is booked to the wage payroll item named "Hourly Pay",
                            ' whatever the row holds.
                            Dim pmPayrollItem As New OdbcParameter("@PayrollItemWageRefListID", Me.GetPayrollItemListID("Hourly Pay"))
                            With cmAddTimesheet
                                ' The connection is reassigned on each pass, and Clear drops the
                                ' previous row's six parameters before this row's are added in
                                ' column order.
                                .Connection = m_cnQuickBooks
                                .CommandText = strSQLStatement
                                .Parameters.Clear()
                                .Parameters.AddRange(New OdbcParameter() {pmEmployee, pmMinutes, pmTimesheetDate, pmCustomer, pmItemService, pmPayrollItem})
                                .ExecuteNonQuery()
                            End With
                        Next
                        cmAddTimesheet = Nothing
                End Select


            Catch ex As Exception
                Throw ex
            End Try
        End Sub

    End Class
End Namespace
