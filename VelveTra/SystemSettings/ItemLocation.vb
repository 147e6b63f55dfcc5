' Configures the shared base business object for item locations. It supplies the table aliases and
' the stored procedure names for insert, update, delete, search, get-by-ID, export and import, and
' adds no behaviour of its own.
Namespace SystemSettings
    Public Class ItemLocation
        Inherits Base.BaseBusinessObject
        Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)
            TableAlias1 = "ItemLocation"
            TableAlias2 = "ItemLocation_Meta"
            TableAliasSearch = "ItemLocation"
            StoredProcInsert = "p_obj_ItemLocation_insert"
            StoredProcUpdate = "p_obj_ItemLocation_update"
            StoredProcDelete = "p_obj_ItemLocation_delete"
            StoredProcSearch = "p_obj_ItemLocation_search"
            StoredProcGetByID = "p_obj_ItemLocation_getbyid"
            StoredProcExport = "p_obj_ItemLocation_export"
            StoredProcImport = "p_obj_ItemLocation_import"
        End Sub
    End Class
End Namespace
