Namespace DocumentManagement
    ''' <summary>
    ''' Each instance is bound to one transmittal. The ID is fixed at construction and sent with
    ''' every GetByID.
    ''' </summary>
    Public Class DocumentTransmittalResponse
        Inherits VelveTra.Base.BaseBusinessObject

        ''' <summary>
        ''' Holds the transmittal this instance belongs to. It stays 0 until the constructor sets
        ''' it, and only GetByID reads it.
        ''' </summary>
        Private mTransmittalID As Integer = 0

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String, ByVal tIntTransmittalID As Integer)

            MyBase.New(tstrUserName, tstrConnectString)

            mTransmittalID = tIntTransmittalID

            TableAlias1 = "DocumentTransmittalResponse"
            TableAlias2 = "DocumentTransmittalResponse_Meta"
            ' Aliases 3 and 4 are empty, so only the response table and its _Meta table are named
            ' for this object.
            TableAlias3 = ""
            TableAlias4 = ""

            ' No search alias or search procedure is set, so this object has no search to run.
            TableAliasSearch = ""

            StoredProcInsert = "p_obj_document_transmittal_response_insert"
            StoredProcUpdate = "p_obj_document_transmittal_response_update"
            StoredProcDelete = "p_obj_document_transmittal_response_delete"
            StoredProcSearch = ""
            StoredProcGetByID = "p_obj_document_transmittal_response_getbyid"
            StoredProcImport = ""
            StoredProcExport = ""
            StoredProcDeleteByID = "p_obj_document_transmittal_response_deletebyid"


        End Sub

        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False _
                         , Optional ByVal strRunAsUser As String = "") As DataSet

            ' The constructor always sets a procedure name, so this throws only if
            ' StoredProcGetByID is cleared later.
            If StoredProcGetByID = "" Then
                Throw New Exception("This object does not support GetByID functionality")
            End If

            Dim db As New Support.Database(StoredProcGetByID, ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", tintEntityID)
            db.Add("@TransmittalID", mTransmittalID)
            ' When the flag is False, @CancelRecentlyUsed is left off entirely rather than sent as
            ' 0.
            If tblnCancelRecentlyUsed = True Then
                db.Add("@CancelRecentlyUsed", 1)
            End If
            ' If Execute returns Nothing, the cast gives Nothing and the DataSetName assignment
            ' below throws.
            GetByID = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            ' For example, this gives "DocumentTransmittalResponseObject".
            GetByID.DataSetName = TableAlias1 & "Object"

            RenameDataTables(GetByID)
        End Function

    End Class
End Namespace
