' Configures the shared base business object for production processes. It supplies the table
' aliases and the stored procedure names for insert, update, delete, search, get-by-ID, export and
' import, and adds no behaviour of its own.
Namespace SystemSettings
Public Class ProductionProcess
    Inherits Base.BaseBusinessObject
    Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "ProductionProcess"
        TableAlias2 = "ProductionProcess_Meta"
        TableAliasSearch = "ProductionProcess"
        StoredProcInsert = "p_obj_ProductionProcess_insert"
        StoredProcUpdate = "p_obj_ProductionProcess_update"
        StoredProcDelete = "p_obj_ProductionProcess_delete"
        StoredProcSearch = "p_obj_ProductionProcess_search"
        StoredProcGetByID = "p_obj_ProductionProcess_getbyid"
        StoredProcExport = "p_obj_ProductionProcess_export"
        StoredProcImport = "p_obj_ProductionProcess_import"
    End Sub
End Class
End Namespace
