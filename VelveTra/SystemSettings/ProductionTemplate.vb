' Binds production templates to their tables and stored procedures; BaseBusinessObject does the
' work, and the constructor only supplies the names the entity is tied to.
Imports VelveTra.Base

Namespace SystemSettings
Public Class ProductionTemplate
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "ProductionTemplate"
        ' The second alias names the companion metadata table, following the same Name_Meta
        ' pattern used by the other entities here.
        Me.TableAlias2 = "ProductionTemplate_Meta"
        Me.TableAliasSearch = "ProductionTemplate"
        Me.StoredProcInsert = "p_obj_ProductionTemplate_insert"
        Me.StoredProcUpdate = "p_obj_ProductionTemplate_update"
        Me.StoredProcDelete = "p_obj_ProductionTemplate_delete"
        Me.StoredProcSearch = "p_obj_ProductionTemplate_search"
        Me.StoredProcGetByID = "p_obj_ProductionTemplate_getbyid"
        Me.StoredProcExport = "p_obj_ProductionTemplate_export"
        Me.StoredProcImport = "p_obj_ProductionTemplate_import"
    End Sub

End Class
End Namespace
