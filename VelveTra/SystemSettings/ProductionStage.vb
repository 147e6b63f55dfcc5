' Configures the shared base business object for production stages, in the same way as for
' production processes. It gives the table aliases and the stored procedure names for each
' standard operation, including export and import.
Namespace SystemSettings
Public Class ProductionStage
    Inherits Base.BaseBusinessObject
    Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "ProductionStage"
        TableAlias2 = "ProductionStage_Meta"
        TableAliasSearch = "ProductionStage"
        StoredProcInsert = "p_obj_ProductionStage_insert"
        StoredProcUpdate = "p_obj_ProductionStage_update"
        StoredProcDelete = "p_obj_ProductionStage_delete"
        StoredProcSearch = "p_obj_ProductionStage_search"
        StoredProcGetByID = "p_obj_ProductionStage_getbyid"
        StoredProcExport = "p_obj_ProductionStage_export"
        StoredProcImport = "p_obj_ProductionStage_import"
    End Sub
End Class
End Namespace
