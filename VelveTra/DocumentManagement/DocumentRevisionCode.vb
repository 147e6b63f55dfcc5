' Document revision codes are set up here as a business object. The user name and connection
' string go to the base class, and the object's table aliases and stored procedure names are then
' set.
Imports System.Web.UI.WebControls
Imports VelveTra.Support
Namespace DocumentManagement
Public Class DocumentRevisionCode
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Unlike DocumentPackage, this sets export and import procedure names and only two table
    ''' aliases, for the code table and its metadata.
    ''' </summary>
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "DocumentRevisionCode"
        TableAlias2 = "DocumentRevisionCode_Meta"

        TableAliasSearch = "DocumentRevisionCode"

        StoredProcInsert = "p_obj_document_revision_code_insert"
        StoredProcUpdate = "p_obj_document_revision_code_update"
        StoredProcDelete = "p_obj_document_revision_code_delete"
        StoredProcSearch = "p_obj_document_revision_code_search"
        StoredProcGetByID = "p_obj_document_revision_code_getbyid"
        StoredProcDeleteByID = "p_obj_document_revision_code_deletebyid"
        StoredProcExport = "p_obj_document_revision_code_export"
        StoredProcImport = "p_obj_document_revision_code_import"

    End Sub

End Class
End Namespace
