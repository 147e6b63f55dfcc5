Imports System.Web.UI.WebControls
Imports VelveTra.Support
Namespace DocumentManagement
''' <summary>
''' Lookup list of document statuses, built like DocumentRevisionCode: two table aliases plus named
''' import and export procedures.
''' </summary>
Public Class DocumentStatus
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Passes the user name and connection string to the base class, then sets the status table
    ''' aliases and all eight procedure names, including export and import.
    ''' </summary>
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' TableAlias3 to TableAlias6 are not assigned in this constructor, whereas the pending
        ' transmittal class sets them explicitly.
        TableAlias1 = "DocumentStatus"
        TableAlias2 = "DocumentStatus_Meta"

        TableAliasSearch = "DocumentStatus"

        StoredProcInsert = "p_obj_document_status_insert"
        StoredProcUpdate = "p_obj_document_status_update"
        StoredProcDelete = "p_obj_document_status_delete"
        StoredProcSearch = "p_obj_document_status_search"
        StoredProcGetByID = "p_obj_document_status_getbyid"
        StoredProcDeleteByID = "p_obj_document_status_deletebyid"
        StoredProcExport = "p_obj_document_status_export"
        StoredProcImport = "p_obj_document_status_import"

    End Sub

End Class
End Namespace
