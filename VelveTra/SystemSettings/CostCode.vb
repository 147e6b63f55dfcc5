' Configures the inherited business-object operations for cost codes. The constructor sets the
' table aliases and the insert, update, delete, search, get-by-ID, import, export and delete-by-ID
' procedures. The class adds no methods of its own.
Imports VelveTra.Base

Namespace SystemSettings
Public Class CostCode
    Inherits BaseBusinessObject

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "CostCode"
        TableAlias2 = "CostCode_Meta"
        TableAliasSearch = "CostCode"

        StoredProcInsert = "p_obj_CostCode_insert"
        StoredProcUpdate = "p_obj_CostCode_update"
        StoredProcDelete = "p_obj_CostCode_delete"
        StoredProcSearch = "p_obj_CostCode_search"
        StoredProcGetByID = "p_obj_CostCode_getbyid"
        StoredProcImport = "p_obj_costcode_import"
        StoredProcExport = "p_obj_costcode_export"
        StoredProcDeleteByID = "p_obj_costcode_deletebyid"
    End Sub

End Class
End Namespace
