' Binds production workstations to their tables and stored procedures, adding nothing to
' BaseBusinessObject beyond the names set in the constructor.
Imports VelveTra.Base

Namespace SystemSettings
Public Class ProductionWorkstation
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "ProductionWorkstation"
        Me.TableAlias2 = "ProductionWorkstation_Meta"
        Me.TableAliasSearch = "ProductionWorkstation"
        Me.StoredProcInsert = "p_obj_ProductionWorkstation_insert"
        Me.StoredProcUpdate = "p_obj_ProductionWorkstation_update"
        Me.StoredProcDelete = "p_obj_ProductionWorkstation_delete"
        Me.StoredProcSearch = "p_obj_ProductionWorkstation_search"
        Me.StoredProcGetByID = "p_obj_ProductionWorkstation_getbyid"
        ' Export and import procedures are named here alongside the insert, update, delete, search
        ' and get-by-ID set, unlike Project.
        Me.StoredProcExport = "p_obj_ProductionWorkstation_export"
        Me.StoredProcImport = "p_obj_ProductionWorkstation_import"
    End Sub

End Class
End Namespace
