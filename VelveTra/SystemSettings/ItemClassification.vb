Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
''' <summary>
''' Maps generic operations, including import and export, onto the item-classification procedures.
''' It sets no delete-by-ID procedure.
''' </summary>
Public Class ItemClassification
    Inherits BaseBusinessObject


    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' The search alias reuses the main table name instead of a separate search source, while
        ' the second alias names the companion _Meta table.
        TableAlias1 = "ItemClassification"
        TableAlias2 = "ItemClassification_Meta"
        TableAliasSearch = "ItemClassification"

        ' Every procedure name here follows one pattern: p_obj_ItemClassification_ followed by the
        ' operation in lowercase, such as getbyid.
        StoredProcInsert = "p_obj_ItemClassification_insert"
        StoredProcUpdate = "p_obj_ItemClassification_update"
        StoredProcDelete = "p_obj_ItemClassification_delete"
        StoredProcSearch = "p_obj_ItemClassification_search"
        StoredProcGetByID = "p_obj_ItemClassification_getbyid"
        StoredProcExport = "p_obj_ItemClassification_export"
        StoredProcImport = "p_obj_ItemClassification_import"
    End Sub

End Class
End Namespace
