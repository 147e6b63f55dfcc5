' Writes entries to the transaction interface log through a single insert procedure. The
' constructor leaves the update, delete, import, export and delete-by-ID procedure names empty.
Namespace SystemSettings
Public Class TransactionInterfaceLog
    Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        TableAlias1 = "TransactionInterfaceLog"
        TableAlias2 = "TransactionInterfaceLog_Meta"
        TableAliasSearch = "TransactionInterfaceLog"
        StoredProcInsert = "p_obj_TransactionInterfaceLog_insert"
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = "p_obj_TransactionInterfaceLog_search"
        StoredProcGetByID = "p_obj_TransactionInterfaceLog_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = ""
    End Sub
    Public Function Insert(ByVal pTransactionID As Integer, ByVal pTransactionInterfaceID As Integer, ByVal pLogTypeID As Integer, ByVal pLogEntry As String, ByVal pName As String) As String
        With New VelveTra.Support.Database(StoredProcInsert, ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@TransactionID", pTransactionID)
            .Add("@TransactionInterfaceID", pTransactionInterfaceID)
            .Add("@LogTypeID", pLogTypeID)
            .Add("@LogDetails", pLogEntry)
            .Add("@Name", pName)
            Insert = .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Function
End Class
End Namespace
