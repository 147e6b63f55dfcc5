' Sets up BaseBusinessObject for document types. After the base constructor runs, it names the
' main, meta and search tables and one stored procedure for each of the eight standard operations.
Namespace DocumentManagement
    Public Class DocumentType
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

            TableAlias1 = "DocumentType"
            TableAlias2 = "DocumentType_Meta"

            ' The search alias reuses the main table name rather than a separate one.
            TableAliasSearch = "DocumentType"

            StoredProcInsert = "p_obj_document_type_insert"
            StoredProcUpdate = "p_obj_document_type_update"
            StoredProcDelete = "p_obj_document_type_delete"
            StoredProcSearch = "p_obj_document_type_search"
            StoredProcGetByID = "p_obj_document_type_getbyid"
            StoredProcDeleteByID = "p_obj_document_type_deletebyid"
            StoredProcExport = "p_obj_document_type_export"
            StoredProcImport = "p_obj_document_type_import"

        End Sub

    End Class
End Namespace
