' Sets up the inherited BaseBusinessObject for document transmittal reasons. The constructor
' passes the user name and connection string to the base. It then names the main and meta tables,
' the search table, and the stored procedure for each of insert, update, delete, search,
' get-by-ID, delete-by-ID, export and import.
Namespace DocumentManagement
    Public Class DocumentTransmittalReason
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

            ' The meta alias is the main alias with a _Meta suffix, the same pattern the other
            ' objects here use.
            TableAlias1 = "DocumentTransmittalReason"
            TableAlias2 = "DocumentTransmittalReason_Meta"

            TableAliasSearch = "DocumentTransmittalReason"

            StoredProcInsert = "p_obj_document_transmittal_reason_insert"
            StoredProcUpdate = "p_obj_document_transmittal_reason_update"
            StoredProcDelete = "p_obj_document_transmittal_reason_delete"
            StoredProcSearch = "p_obj_document_transmittal_reason_search"
            StoredProcGetByID = "p_obj_document_transmittal_reason_getbyid"
            StoredProcDeleteByID = "p_obj_document_transmittal_reason_deletebyid"
            StoredProcExport = "p_obj_document_transmittal_reason_export"
            StoredProcImport = "p_obj_document_transmittal_reason_import"

        End Sub

    End Class
End Namespace
