Namespace DocumentManagement
    Public Class DocumentTransmittal
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            ' MyBase.New must be the first statement in a VB constructor, so the inherited setup
            ' receives the user name and connection string before the alias and procedure names
            ' below are assigned.
            MyBase.New(tstrUserName, tstrConnectString)

            ' Aliases 1 to 6 pair each table with its _Meta table: the transmittal, its recipients
            ' and its documents.
            TableAlias1 = "DocumentTransmittal"
            TableAlias2 = "DocumentTransmittal_Meta"
            TableAlias3 = "DocumentTransmittalRecipient"
            TableAlias4 = "DocumentTransmittalRecipient_Meta"
            TableAlias5 = "DocumentTransmittalDocument"
            TableAlias6 = "DocumentTransmittalDocument_Meta"

            ' Searches use the main transmittal table name, the same value as TableAlias1.
            TableAliasSearch = "DocumentTransmittal"

            ' These names and StoredProcDeleteByID name this object's standard procedures; the
            ' other methods in this class pass their own procedure names as literals and do not
            ' read these properties.
            StoredProcInsert = "p_obj_document_transmittal_insert"
            StoredProcUpdate = "p_obj_document_transmittal_update"
            StoredProcDelete = "p_obj_document_transmittal_delete"
            StoredProcSearch = "p_obj_document_transmittal_search"
            StoredProcGetByID = "p_obj_document_transmittal_getbyid"
            ' Empty names mark import and export as having no procedure for this object.
            StoredProcImport = ""
            StoredProcExport = ""
            StoredProcDeleteByID = "p_obj_document_transmittal_deletebyid"

        End Sub

        Public Function GetPendingTransmittal(ByVal pOption As Integer, ByVal pContactID As Integer, ByVal pDocumentID As Integer) As DataSet
            Dim db As New Support.Database("p_obj_document_pending_transmittal_wizard", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@bytype", pOption)
            db.Add("@contactID", pContactID)
            db.Add("@documentID", pDocumentID)
            ' CType casts the Object that Execute returns; if it is Nothing, the DataSetName
            ' assignment on the next line throws a NullReferenceException.
            GetPendingTransmittal = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            ' Callers find this result under the name "PendingWizard".
            GetPendingTransmittal.DataSetName = "PendingWizard"
        End Function

        Public Function GetDocumentTransmittalDocuments(ByVal pintTransmittalID As Integer) As DataSet
            Dim db As New Support.Database("p_obj_document_transmittal_getdocument", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            GetDocumentTransmittalDocuments = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetDocumentTransmittalDocuments.DataSetName = "DocumentTransmittalDocument"
        End Function

        ''' <summary>
        ''' This links the transmittal to a document revision ID, not a document ID, and
        ''' DeleteDocumentTransmittalDocument takes the same pair of IDs under the same parameter
        ''' names.
        ''' </summary>
        Public Sub AddDocumentTransmittalDocument(ByVal pintTransmittalID As Integer, ByVal intDocumentRevisionID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_adddocument", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            db.Add("@DocumentRevisionID", intDocumentRevisionID)
            ' Nothing from this call reaches the caller; the method's only result is what the
            ' procedure writes.
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Sub AddDocumentTransmittalRecipient(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_addrecipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            db.Add("@ContactID", intContactID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        ''' <summary>
        ''' Follows the same steps as GetDocumentTransmittalDocuments against the recipient
        ''' procedure, and names the result to match TableAlias3.
        ''' </summary>
        Public Function GetDocumentTransmittalRecipients(ByVal pintTransmittalID As Integer) As DataSet
            Dim db As New Support.Database("p_obj_document_transmittal_getrecipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            GetDocumentTransmittalRecipients = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetDocumentTransmittalRecipients.DataSetName = "DocumentTransmittalRecipient"
        End Function

        Public Sub AddDocumentTransmittalPackageRecipient(ByVal pintTransmittalID As Integer, intDocumentPakckageID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_addpackage_recipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", intDocumentPakckageID)
            db.Add("@transmittalID", pintTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        ''' <summary>
        ''' Takes the same two IDs with the same parameter mapping as
        ''' AddDocumentTransmittalPackageRecipient, but calls a different procedure.
        ''' </summary>
        Public Sub AddDocumentTransmittalPackage(ByVal pintTransmittalID As Integer, intDocumentPakckageID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_addpackage", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", intDocumentPakckageID)
            db.Add("@transmittalID", pintTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Sub AddDocumentTransmittalCopy(ByVal pintTransmittalID As Integer, intDocumentTransmittalID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_addtransmittal", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", intDocumentTransmittalID)
            db.Add("@transmittalID", pintTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Sub AddDocumentTransmittalCopyRecipient(ByVal pintTransmittalID As Integer, intDocumentPakckageID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_addtransmittal_recipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", intDocumentPakckageID)
            db.Add("@transmittalID", pintTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        ''' <summary>
        ''' Sends the same two IDs under the same names as AddDocumentTransmittalDocument, against
        ''' the delete procedure.
        ''' </summary>
        Public Sub DeleteDocumentTransmittalDocument(ByVal pintTransmittalID As Integer, ByVal intDocumentRevisionID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_deletedocument", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            db.Add("@DocumentRevisionID", intDocumentRevisionID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        ''' <summary>
        ''' Sends the same transmittal and contact IDs under the same names as
        ''' AddDocumentTransmittalRecipient, against the delete procedure.
        ''' </summary>
        Public Sub DeleteDocumentTransmittalRecipient(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_deleterecipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            db.Add("@ContactID", intContactID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        ''' <summary>
        ''' intIsLeader is passed through as an Integer flag, not a Boolean.
        ''' </summary>
        Public Sub SetRecipientTeamLeader(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer, ByVal intIsLeader As Integer)
            ' The flag is passed on unchanged, so setting and clearing the leader are the same
            ' call with different intIsLeader values.
            Dim db As New Support.Database("p_obj_document_transmittal_set_teamleader", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintTransmittalID)
            db.Add("@ContactID", intContactID)
            db.Add("@IsLeader", intIsLeader)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Sub AddDocumentDistributionListRecipient(ByVal pintID As Integer, ByVal pintTransmittalID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_add_distribution_recipient", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", pintID)
            db.Add("@transmittalID", pintTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Function GetTransmittalResponses(ByVal pintTransmittalID As Integer) As DataSet
            Dim db As New Support.Database("p_obj_document_transmittal_getresponses", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@TransmittalID", pintTransmittalID)
            GetTransmittalResponses = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetTransmittalResponses.DataSetName = "DocumentTransmittalResponses"
        End Function

        Public Sub RemoveOldPending(ByVal pintTransmittalID As Integer, ByVal pintDocumentRevisionID As Integer, ByVal pRecipientID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_pending_done", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@DocumentTransmittalID", pintTransmittalID)
            db.Add("@DocumentRevisionID", pintDocumentRevisionID)
            db.Add("@RecipientID", pRecipientID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub
        ''' <summary>
        ''' Builds a transmittal in one call: the wizard's DataSet travels as XML, and the header
        ''' fields travel as separate parameters. pResponseDate and pNotes are typed Object, so a
        ''' caller may pass a value that is not a date or string, such as DBNull.Value, and it is
        ''' passed on as given.
        ''' </summary>
        Public Function CreateTransmittalFromWizard(ByVal objDataSet As DataSet, _
               ByVal pName As String, _
               ByVal pSentBy As Integer, _
               ByVal pReason As Integer, _
               ByVal pAcknowledge As Integer, _
               ByVal pResponse As Integer, _
               ByVal pResponseDate As Object, _
               ByVal pNotes As Object, _
               ByVal pMulti As Integer, _
               ByVal pFinal As Integer, _
               ByVal pResponseMessageID As Integer, _
               ByVal pCopies As Integer, _
               ByVal pContractID As Integer, _
               Optional ByVal pFacilityID As Integer = 0) As DataSet

            Dim db As New Support.Database("p_obj_document_transmittal_wizard", ConnectString, True)
            db.Add("@username", UserName)
            ' GetXml writes every table in objDataSet into one XML string; if objDataSet is
            ' Nothing, this line throws before the procedure runs.
            db.Add("@xml", objDataSet.GetXml())
            db.Add("@name", pName)
            db.Add("@sentbyID", pSentBy)
            db.Add("@reasonID", pReason)
            db.Add("@Acknowledge", pAcknowledge)
            db.Add("@Response", pResponse)
            db.Add("@ResponseDate", pResponseDate)
            db.Add("@Notes", pNotes)
            db.Add("@Multi", pMulti)
            db.Add("@Final", pFinal)
            db.Add("@ResponseMessageID", pResponseMessageID)
            db.Add("@Copies", pCopies)
            db.Add("@ContractID", pContractID)
            ' A facility is sent only when pFacilityID is above 0. The default of 0, or any
            ' negative value, leaves @FacilityID off the call entirely.
            If pFacilityID > 0 Then
                db.Add("@FacilityID", pFacilityID)
            End If
            ' No DataSetName is set here, so the result keeps whatever name Execute gives it.
            CreateTransmittalFromWizard = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        End Function


        Public Sub SetDocumentTransmittalAsSent(ByVal intDocumentTransmittalID As Integer)
            Dim db As New Support.Database("p_obj_document_transmittal_set_as_sent", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", intDocumentTransmittalID)
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Sub SetTransmittalAsSent(ByVal objLookupDataSet As DataSet)

            Dim db As New Support.Database("p_obj_document_transmittal_set_as_sent", ConnectString, True)
            db.Add("@username", UserName)
            ' @id is fixed at 0 while the transmittal IDs travel in the XML below;
            ' SetDocumentTransmittalAsSent is the form that sends a real @id and no list.
            db.Add("@id", 0)
            db.Add("@transmittals", objLookupDataSet.GetXml())
            Dim DataSet As DataSet = CType(db.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

    End Class
End Namespace
