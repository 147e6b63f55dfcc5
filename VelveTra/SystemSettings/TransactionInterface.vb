' Wraps the transaction interface and transaction import stored procedures. Each method builds a
' VelveTra.Support.Database command for one procedure, adds @UserName from the inherited UserName
' plus its own parameters, and executes it once. The export readers return DataSets whose tables
' are renamed so callers can address them by name. The import methods store a DataSet as XML
' through SaveTransactionImport, then list, compare, apply or delete stored imports by their
' TransactionImportID. No state is kept between calls beyond the user name, connection string and
' procedure names set at construction.
Namespace SystemSettings
Public Class TransactionInterface
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Fills the inherited alias and procedure name properties. Insert and Update below read
    ''' StoredProcInsert and StoredProcUpdate, so clearing either name turns that call into a no-op.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        TableAlias1 = "TransactionInterface"
        TableAlias2 = "TransactionInterface_Meta"
        TableAliasSearch = "TransactionInterface"
        StoredProcInsert = "p_obj_TransactionInterface_insert"
        StoredProcUpdate = "p_obj_TransactionInterface_update"
        StoredProcDelete = "p_obj_TransactionInterface_delete"
        StoredProcSearch = "p_obj_TransactionInterface_search"
        StoredProcGetByID = "p_obj_TransactionInterface_getbyid"
        StoredProcImport = "p_obj_TransactionInterface_import"
        StoredProcExport = "p_obj_TransactionInterface_export"
        StoredProcDeleteByID = "p_obj_TransactionInterface_deletebyid"
    End Sub
    Public Overrides Function Insert(ByVal tobjDataSet As DataSet) As Integer
        ' With no insert procedure name the method exits without touching the database and returns
        ' the Integer default of 0.
        If StoredProcInsert = "" Then
        Else
            With New VelveTra.Support.Database(StoredProcInsert, ConnectString, True)
                .Add("@UserName", UserName)
                ' The whole DataSet is sent as XML. The first row of the first table must also
                ' exist and have a Script column, which is sent on its own; otherwise the row or
                ' column lookup throws before anything executes.
                .Add("@XML", tobjDataSet.GetXml)
                .Add("@Script", tobjDataSet.Tables(0).Rows(0)("Script"))
                ' The scalar returned by the procedure is converted to Integer as the method's
                ' result.
                Return .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With
        End If
    End Function
    ''' <summary>
    ''' The parameter is typed Object rather than DataSet, so GetXml and Tables are resolved at run
    ''' time and fail only when these lines run. As with Insert, an empty StoredProcUpdate skips the
    ''' call, and the first row must have a Script column.
    ''' </summary>
    Public Overrides Sub Update(ByVal tobjDataSet As Object)
        If StoredProcUpdate = "" Then
        Else
            With New VelveTra.Support.Database(StoredProcUpdate, ConnectString, True)
                .Add("@UserName", UserName)
                .Add("@XML", tobjDataSet.GetXml)
                .Add("@Script", tobjDataSet.Tables(0).Rows(0)("Script"))
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Returns the procedure's result sets, with the first renamed GroupedData and the second
    ''' UngroupedData. The procedure must return at least two tables or the Tables(1) lookup throws.
    ''' The next three readers follow the same pattern with different procedures.
    ''' </summary>
    Public Function GetPurchaseInvoiceTransactions() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_gettransactionstoexport_purchaseinvoice", ConnectString, True)
            .Add("@UserName", UserName)
            ' Assigning to the function name sets the return value, which the next two lines then
            ' rename in place.
            GetPurchaseInvoiceTransactions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            GetPurchaseInvoiceTransactions.Tables(0).TableName = "GroupedData"
            GetPurchaseInvoiceTransactions.Tables(1).TableName = "UngroupedData"
        End With
    End Function
    Public Function GetPurchaseOrderTransactions() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_gettransactionstoexport_purchaseorder", ConnectString, True)
            .Add("@UserName", UserName)
            GetPurchaseOrderTransactions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            GetPurchaseOrderTransactions.Tables(0).TableName = "GroupedData"
            GetPurchaseOrderTransactions.Tables(1).TableName = "UngroupedData"
        End With
    End Function
    Public Function GetSalesInvoiceTransactions() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_gettransactionstoexport_salesinvoice", ConnectString, True)
            .Add("@UserName", UserName)
            GetSalesInvoiceTransactions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            GetSalesInvoiceTransactions.Tables(0).TableName = "GroupedData"
            GetSalesInvoiceTransactions.Tables(1).TableName = "UngroupedData"
        End With
    End Function
    ''' <summary>
    ''' The table names match the other three readers, so every export reader yields GroupedData and
    ''' UngroupedData.
    ''' </summary>
    Public Function GetTimesheetTransactions() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_gettransactionstoexport_employeetimesheet", ConnectString, True)
            .Add("@UserName", UserName)
            GetTimesheetTransactions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            GetTimesheetTransactions.Tables(0).TableName = "GroupedData"
            GetTimesheetTransactions.Tables(1).TableName = "UngroupedData"
        End With
    End Function
    Public Sub SetTransactionToExported(ByVal pID As Integer, ByVal pTransactionInterfaceTypeID As Integer)
        With New VelveTra.Support.Database("p_obj_transactioninterface_settransactiontoexported", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionID", pID)
            .Add("@TransactionInterfaceTypeID", pTransactionInterfaceTypeID)
            Dim lobjDS As DataSet = .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    ''' <summary>
    ''' Passes only the order ID, and any value the procedure returns is discarded.
    ''' </summary>
    Public Sub IncrementPurchaseOrderEDIAmendment(ByVal id As Integer)
        With New VelveTra.Support.Database("p_obj_transactioninterface_incrementpurchaseorder_ediamendment", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@ID", id)
            .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    ''' <summary>
    ''' Fetches one purchase order by ID as two tables named PurchaseOrder and PurchaseOrderItem.
    ''' Fewer than two result tables makes the renaming throw.
    ''' </summary>
    Public Function GetPurchaseOrderForEDI(ByVal id As Integer) As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_getpurchaseordertoexport_edi", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@ID", id)
            GetPurchaseOrderForEDI = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            GetPurchaseOrderForEDI.Tables(0).TableName = "PurchaseOrder"
            GetPurchaseOrderForEDI.Tables(1).TableName = "PurchaseOrderItem"
        End With
    End Function
    ''' <summary>
    ''' Returns the procedure's DataSet unchanged, with default table names; GetOpenPurchaseOrders
    ''' below works the same way.
    ''' </summary>
    Public Function GetMillSuppliers() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_getmillsuppliers", ConnectString, True)
            .Add("@UserName", UserName)
            GetMillSuppliers = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    Public Function GetOpenPurchaseOrders() As DataSet
        With New VelveTra.Support.Database("p_obj_transactioninterface_getopenpurchaseorders", ConnectString, True)
            .Add("@UserName", UserName)
            GetOpenPurchaseOrders = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    Public Sub SaveTransactionImport(ByVal pDataSet As DataSet,
                                     ByVal pTransactionImportType As Integer,
                                     ByVal pReferenceID As Integer,
                                     ByVal pReferenceName As String,
                                     ByVal pReferenceID2 As Integer,
                                     ByVal pFileName As String)
        With New VelveTra.Support.Database("p_obj_transactionimport_insert", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@ImportTypeID", pTransactionImportType)
            ' A positive pReferenceID wins and the name is not sent; zero or a negative value
            ' sends pReferenceName instead. For example, ID 12 with name "ABC" sends only
            ' @ReferenceID = 12, while ID 0 with "ABC" sends only @ReferenceName.
            If pReferenceID > 0 Then .Add("@ReferenceID", pReferenceID) Else .Add("@ReferenceName", pReferenceName)
            ' The second reference is optional: it is sent only when positive, so 0 omits
            ' @ReferenceID2 entirely.
            If pReferenceID2 > 0 Then .Add("@ReferenceID2", pReferenceID2)
            .Add("@FileName", pFileName)
            .Add("@File", pDataSet.GetXml)
            Dim lobjDS As DataSet = .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    ''' <summary>
    ''' The listing methods filter by nothing, by import type, by type plus numeric reference, or by
    ''' a single TransactionImportID, and each returns the procedure's DataSet as is.
    ''' </summary>
    Public Function RetrieveTransactionImports() As DataSet
        With New VelveTra.Support.Database("p_obj_transactionimport_get_all", ConnectString, True)
            .Add("@UserName", UserName)
            RetrieveTransactionImports = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    Public Function RetrieveTransactionImportsByType(ByVal pTransactionImportType As Integer) As DataSet
        With New VelveTra.Support.Database("p_obj_transactionimport_get_by_type", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@ImportTypeID", pTransactionImportType)
            RetrieveTransactionImportsByType = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    Public Function RetrieveTransactionImportsByTypeAndReference(ByVal pTransactionImportType As Integer, ByVal pReference As Integer) As DataSet
        With New VelveTra.Support.Database("p_obj_transactionimport_get_by_reference", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@ImportTypeID", pTransactionImportType)
            .Add("@ReferenceID", pReference)
            RetrieveTransactionImportsByTypeAndReference = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    Public Function RetrieveTransactionImportByID(ByVal pTransactionImportID As Integer) As DataSet
        With New VelveTra.Support.Database("p_obj_transactionimport_get_by_id", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionImportID", pTransactionImportID)
            RetrieveTransactionImportByID = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    ''' <summary>
    ''' Runs the roll-reference import for one stored import identified by its ID; nothing is
    ''' returned.
    ''' </summary>
    Public Sub TransactionImportRollReferences(ByVal pTransactionImportID As Integer)
        With New VelveTra.Support.Database("p_obj_transactionimport_rollreference_import", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionImportID", pTransactionImportID)
            .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    ''' <summary>
    ''' pUpdateXML is passed through untouched as a string, so the caller must build the XML the
    ''' procedure reads.
    ''' </summary>
    Public Sub TransactionImportPOUpdates(ByVal pTransactionImportID As Integer, ByVal pUpdateXML As String)
        With New VelveTra.Support.Database("p_obj_transactionimport_purchaseorderupdate_import", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionImportID", pTransactionImportID)
            .Add("@XML", pUpdateXML)
            .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    Public Sub TransactionImportDelete(ByVal pTransactionImportID As Integer, ByVal pImportTypeID As Integer)
        With New VelveTra.Support.Database("p_obj_transactionimport_deletebyid", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionImportID", pTransactionImportID)
            .Add("@ImportTypeID", pImportTypeID)
            .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub
    ''' <summary>
    ''' Returns a DataSet named PurchaseOrderImports with tables PurchaseOrderHeader and
    ''' PurchaseOrderMatch. The DataSetName becomes the root element if the result is later
    ''' serialized with GetXml, and fewer than two tables makes the renaming throw.
    ''' </summary>
    Public Function TransactionImportPOMatch(ByVal pTransactionImportID As Integer) As DataSet
        With New VelveTra.Support.Database("p_obj_transactionimport_purchaseorderupdate_compare", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionImportID", pTransactionImportID)
            TransactionImportPOMatch = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            TransactionImportPOMatch.DataSetName = "PurchaseOrderImports"
            TransactionImportPOMatch.Tables(0).TableName = "PurchaseOrderHeader"
            TransactionImportPOMatch.Tables(1).TableName = "PurchaseOrderMatch"
        End With
    End Function
End Class
End Namespace
