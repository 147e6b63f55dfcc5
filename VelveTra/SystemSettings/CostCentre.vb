' Configures the inherited business-object operations for cost centres. The constructor names the
' main and metadata tables and sets the insert, update, delete, search, get-by-ID, import, export
' and delete-by-ID procedures. All behaviour beyond that comes from the base class.
Imports VelveTra.Base

Namespace SystemSettings
Public Class CostCentre
    Inherits BaseBusinessObject

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "CostCentre"
        TableAlias2 = "CostCentre_Meta"
        TableAliasSearch = "CostCentre"

        StoredProcInsert = "p_obj_CostCentre_insert"
        StoredProcUpdate = "p_obj_CostCentre_update"
        StoredProcDelete = "p_obj_CostCentre_delete"
        StoredProcSearch = "p_obj_CostCentre_search"
        StoredProcGetByID = "p_obj_CostCentre_getbyid"
        StoredProcImport = "p_obj_costcentre_import"
        StoredProcExport = "p_obj_costcentre_export"
        StoredProcDeleteByID = "p_obj_costcentre_deletebyid"

    End Sub

End Class
End Namespace
