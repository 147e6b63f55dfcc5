Imports System.Web.UI.WebControls
Imports System.Xml
Imports VelveTra.Support

Namespace DocumentManagement
''' <summary>
''' RFI business object kept on the transmittal tables, with all six aliases naming transmittal
''' tables. Insert, update, search and get-by-ID use RFI procedures. Both delete procedures are the
''' transmittal ones.
''' </summary>
Public Class DocumentRFI
    Inherits VelveTra.Base.BaseBusinessObject

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' The aliases come in table and _Meta pairs: header, recipients, documents. TableAlias1 is
        ' also the value that the four user-field overrides at the end restore after their base
        ' calls, so changing it here means changing those restore lines too.
        TableAlias1 = "DocumentTransmittal"
        TableAlias2 = "DocumentTransmittal_Meta"
        TableAlias3 = "DocumentTransmittalRecipient"
        TableAlias4 = "DocumentTransmittalRecipient_Meta"
        TableAlias5 = "DocumentTransmittalDocument"
        TableAlias6 = "DocumentTransmittalDocument_Meta"

        ' Search results use the same header alias as TableAlias1.
        TableAliasSearch = "DocumentTransmittal"

        StoredProcInsert = "p_obj_document_rfi_insert"
        StoredProcUpdate = "p_obj_document_rfi_update"
        StoredProcDelete = "p_obj_document_transmittal_delete"
        StoredProcSearch = "p_obj_document_rfi_search"

        StoredProcGetByID = "p_obj_document_rfi_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_document_transmittal_deletebyid"

    End Sub

    Public Function GetPendingTransmittal(ByVal pOption As Integer, ByVal pContactID As Integer, ByVal pDocumentID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        ' Each method builds a fresh Database object for its own procedure, so no parameters carry
        ' over from one call to the next.
        MyData = New Database("p_obj_document_pending_transmittal_wizard", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@bytype", pOption)
            .Add("@contactID", pContactID)
            .Add("@documentID", pDocumentID)

            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ' DataSet.GetXml uses DataSetName as its root element, so this rename sets the outer
            ' tag of any XML produced from the result.
            ObjDataSet.DataSetName = "PendingWizard"

        End With

        GetPendingTransmittal = ObjDataSet
    End Function
    Public Function GetDocumentTransmittalDocuments(ByVal pintTransmittalID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_getdocument", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ObjDataSet.DataSetName = "DocumentTransmittalDocument"
        End With

        GetDocumentTransmittalDocuments = ObjDataSet
    End Function


    ''' <summary>
    ''' Transmittal documents are keyed by document revision ID, whereas package documents use a
    ''' document ID.
    ''' </summary>
    Public Sub AddDocumentTransmittalDocument(ByVal pintTransmittalID As Integer, ByVal intDocumentRevisionID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_adddocument", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            .Add("@DocumentRevisionID", intDocumentRevisionID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Sub AddDocumentTransmittalRecipient(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_addrecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            .Add("@ContactID", intContactID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    ''' <summary>
    ''' The result is named after TableAlias3, the recipients table, and that name becomes the root
    ''' element of its XML.
    ''' </summary>
    Public Function GetDocumentTransmittalRecipients(ByVal pintTransmittalID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_getrecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)

            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ObjDataSet.DataSetName = "DocumentTransmittalRecipient"

        End With

        GetDocumentTransmittalRecipients = ObjDataSet
    End Function
    Public Sub AddDocumentTransmittalPackageRecipient(ByVal pintTransmittalID As Integer, ByVal intDocumentPakckageID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_addpackage_recipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", intDocumentPakckageID)
            .Add("@transmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub
    ''' <summary>
    ''' Takes the same two arguments as AddDocumentTransmittalPackageRecipient and maps them the
    ''' same way; only the procedure differs.
    ''' </summary>
    Public Sub AddDocumentTransmittalPackage(ByVal pintTransmittalID As Integer, ByVal intDocumentPakckageID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_addpackage", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", intDocumentPakckageID)
            .Add("@transmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Sub AddDocumentTransmittalCopy(ByVal pintTransmittalID As Integer, ByVal intDocumentTransmittalID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_addtransmittal", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", intDocumentTransmittalID)
            .Add("@transmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)
        End With

    End Sub
    Public Sub AddDocumentTransmittalCopyRecipient(ByVal pintTransmittalID As Integer, ByVal intDocumentPakckageID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_addtransmittal_recipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", intDocumentPakckageID)
            .Add("@transmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub
    ''' <summary>
    ''' Takes the same two keys as AddDocumentTransmittalDocument, under the same parameter names.
    ''' The pair used to add a document is therefore the pair to pass here.
    ''' </summary>
    Public Sub DeleteDocumentTransmittalDocument(ByVal pintTransmittalID As Integer, ByVal intDocumentRevisionID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_deletedocument", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            .Add("@DocumentRevisionID", intDocumentRevisionID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Sub DeleteDocumentTransmittalRecipient(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_deleterecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            .Add("@ContactID", intContactID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    ''' <summary>
    ''' The leader flag is an Integer passed through unchanged, so the caller supplies the exact
    ''' numeric value. There is no Boolean-to-0/1 step here, unlike the Math.Abs conversion in
    ''' ContractNesting.
    ''' </summary>
    Public Sub SetRecipientTeamLeader(ByVal pintTransmittalID As Integer, ByVal intContactID As Integer, ByVal intIsLeader As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_set_teamleader", ConnectString, True)
        With MyData
            .Add("@username", UserName)
            .Add("@id", pintTransmittalID)
            .Add("@ContactID", intContactID)
            .Add("@IsLeader", intIsLeader)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)
        End With
    End Sub

    Public Sub AddDocumentDistributionListRecipient(ByVal pintID As Integer, ByVal pintTransmittalID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_add_distribution_recipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintID)
            .Add("@transmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Function GetTransmittalResponses(ByVal pintTransmittalID As Integer) As DataSet

        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_getresponses", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@TransmittalID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ObjDataSet.DataSetName = "DocumentTransmittalResponses"
        End With

        GetTransmittalResponses = ObjDataSet
    End Function

    ''' <summary>
    ''' All three keys are required: transmittal, document revision and recipient.
    ''' </summary>
    Public Sub RemoveOldPending(ByVal pintTransmittalID As Integer, ByVal pintDocumentRevisionID As Integer, ByVal pRecipientID As Integer)

        Dim ObjDataset As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_pending_done", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            ' The keys here use full names, @DocumentTransmittalID and @RecipientID, rather than
            ' the @id used elsewhere in this class.
            .Add("@DocumentTransmittalID", pintTransmittalID)
            .Add("@DocumentRevisionID", pintDocumentRevisionID)
            .Add("@RecipientID", pRecipientID)
            ObjDataset = .Execute(Database.ResultType.Scalar, False, True)
        End With
    End Sub

    ''' <summary>
    ''' Subject, notes and response date are typed Object, so a caller can pass values other than
    ''' strings or dates, such as DBNull.Value. The selected rows travel as the DataSet's XML.
    ''' </summary>
    Public Function CreateRFIFromWizard(ByVal objDataSet As DataSet, ByVal pName As String, ByVal pSentBy As Integer, ByVal pSubject As Object, ByVal pNotes As Object, ByVal pMulti As Integer, ByVal pFinal As Integer, ByVal pResponseMessageID As Integer, ByVal pResponseDate As Object, ByVal pIntContractID As Integer, Optional ByVal pFacilityID As Int32 = 0) As DataSet
        Dim MyResultSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_rfi_wizard", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            ' GetXml writes data without schema. The root element is the caller's DataSetName and
            ' each row becomes an element named after its table, so renaming either one changes
            ' what the procedure receives.
            .Add("@xml", objDataSet.GetXml)
            .Add("@name", pName)
            .Add("@sentbyID", pSentBy)
            .Add("@Subject", pSubject)
            .Add("@Notes", pNotes)
            .Add("@Multi", pMulti)
            .Add("@Final", pFinal)
            .Add("@ResponseMessageID", pResponseMessageID)
            .Add("@ResponseDate", pResponseDate)
            .Add("@ContractID", pIntContractID)
            ' The default of 0, or any negative value, leaves @FacilityID off the call entirely.
            If pFacilityID > 0 Then
                .Add("@FacilityID", pFacilityID)
            End If
            MyResultSet = .Execute(Database.ResultType.DataSet, False, True)
        End With

        ' The result is returned exactly as the procedure produced it, with no DataSetName set.
        CreateRFIFromWizard = MyResultSet
    End Function

    Public Sub SetDocumentTransmittalAsSent(ByVal intDocumentTransmittalID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_set_as_sent", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", intDocumentTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub
    Public Sub SetTransmittalAsSent(ByVal objLookupDataSet As DataSet)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_transmittal_set_as_sent", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", 0)
            .Add("@transmittals", objLookupDataSet.GetXml)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)
        End With

    End Sub
    ''' <summary>
    ''' User fields are read under the DocumentRFI alias, not DocumentTransmittal. This override
    ''' restores TableAlias1 to DocumentTransmittal after it returns.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
        TableAlias1 = "DocumentRFI"
        ' If the base call throws, the restore line never runs and TableAlias1 stays DocumentRFI
        ' for later calls on this instance. The same holds for the other three overrides below.
        GetUserFieldData = MyBase.GetUserFieldData(pIntID)
        TableAlias1 = "DocumentTransmittal"
    End Function
    ''' <summary>
    ''' This also restores TableAlias1 to DocumentTransmittal afterwards.
    ''' </summary>
    Public Overrides Function GetUserFields() As DataSet
        TableAlias1 = "DocumentRFI"
        GetUserFields = MyBase.GetUserFields()
        TableAlias1 = "DocumentTransmittal"
    End Function
    ''' <summary>
    ''' TableAlias1 is switched to DocumentRFI for the base call, then DocumentTransmittal is
    ''' restored. Because the alias is instance state, another call on the same instance during the
    ''' update sees DocumentRFI.
    ''' </summary>
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As System.Data.DataSet)
        TableAlias1 = "DocumentRFI"
        ' An exception here likewise skips the restore, leaving the DocumentRFI alias in place for
        ' whatever this instance does next.
        MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
        TableAlias1 = "DocumentTransmittal"
    End Sub
    ''' <summary>
    ''' Same switch and restore as UpdateUserFieldData, so later calls on this instance use the
    ''' DocumentTransmittal alias again.
    ''' </summary>
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As System.Data.DataSet)
        TableAlias1 = "DocumentRFI"
        MyBase.UpdateUserFields(objDataSet)
        TableAlias1 = "DocumentTransmittal"
    End Sub
End Class
End Namespace
