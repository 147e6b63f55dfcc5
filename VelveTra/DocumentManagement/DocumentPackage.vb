' Document packages are read and changed here through stored procedures. The constructor records
' table aliases and stored procedure names on the inherited base business object. Each other
' method builds a fresh Database object for one named procedure, adds the inherited UserName as
' @username and a package identifier as @id, and then executes it. Callers therefore act under the
' user and connection string the object was created with. The read methods return DataSets or
' scalars, document linking returns an ID, and the recipient, document-delete and team-leader
' methods return nothing.
Imports System.Web.UI.WebControls
Imports System.Xml
Imports VelveTra.Support

Namespace DocumentManagement
Public Class DocumentPackage
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Passes the caller's user name and connection string to the base class. It then sets four
    ''' table aliases in the order package, package metadata, package document and package document
    ''' metadata, followed by the search alias and the insert, update, delete, search, get-by-ID and
    ''' delete-by-ID procedure names.
    ''' </summary>
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "DocumentPackage"
        TableAlias2 = "DocumentPackage_Meta"
        TableAlias3 = "DocumentPackageDocument"
        TableAlias4 = "DocumentPackageDocument_Meta"
        TableAlias5 = ""
        TableAlias6 = ""

        TableAliasSearch = "DocumentPackage"

        StoredProcInsert = "p_obj_document_package_insert"
        StoredProcUpdate = "p_obj_document_package_update"
        StoredProcDelete = "p_obj_document_package_delete"
        StoredProcSearch = "p_obj_document_package_search"
        StoredProcGetByID = "p_obj_document_package_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_document_package_deletebyid"

    End Sub

    ''' <summary>
    ''' Returns every recipient row the procedure yields for one package.
    ''' </summary>
    Public Function GetDocumentPackageRecipients(ByVal pintPackageID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        ' The connection string comes from the base object, so this call runs against the same
        ' database the object was constructed for.
        MyData = New Database("p_obj_document_package_getrecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)

            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ' Renaming the set gives it DocumentTransmittalRecipient as its root element name if
            ' it is written out as XML.
            ObjDataSet.DataSetName = "DocumentTransmittalRecipient"

        End With

        GetDocumentPackageRecipients = ObjDataSet
    End Function
    ''' <summary>
    ''' Executes the reason procedure for one package and returns its single scalar value as an
    ''' Integer.
    ''' </summary>
    Public Function GetDocumentPackageReason(ByVal pintPackageID As Integer) As Integer
        Dim ObjDataSet As DataSet
        Dim MyData As Database
        Dim intReturn As Integer = 0
        MyData = New Database("p_obj_document_package_getreason", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            intReturn = .Execute(Database.ResultType.Scalar, False, True)

        End With

        Return intReturn
    End Function
    Public Sub AddDocumentPackageRecipient(ByVal pintPackageID As Integer, ByVal intContactID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_addrecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            .Add("@ContactID", intContactID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Sub AddDocumentDistributionListRecipient(ByVal pintTransmittalID As Integer, ByVal pintPackageID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_add_distribution_recipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            .Add("@packageID", pintTransmittalID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub


    Public Sub DeleteDocumentPackageRecipient(ByVal pintPackageID As Integer, ByVal intContactID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_deleterecipient", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            .Add("@ContactID", intContactID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Function GetDocumentPackageDocuments(ByVal pintPackageID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_getdocument", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ObjDataSet.DataSetName = "DocumentTransmittalDocument"

        End With

        GetDocumentPackageDocuments = ObjDataSet
    End Function
    ''' <summary>
    ''' Has the same call shape as GetDocumentPackageDocuments but uses the revision procedure. The
    ''' result is given the same DataSetName, DocumentTransmittalDocument.
    ''' </summary>
    Public Function GetDocumentPackageDocumentsRevision(ByVal pintPackageID As Integer) As DataSet
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_getdocument_revision", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
            ObjDataSet.DataSetName = "DocumentTransmittalDocument"
        End With

        GetDocumentPackageDocumentsRevision = ObjDataSet
    End Function
    ''' <summary>
    ''' Links a document to a package and returns the first column of the first row of the first
    ''' result table.
    ''' </summary>
    Public Function AddDocumentPackageDocument(ByVal pintPackageID As Integer, ByVal intDocumentID As Integer) As Integer
        Dim ObjDataSet As DataSet
        Dim MyData As Database
        Dim iID As Integer

        Try
            MyData = New Database("p_obj_document_package_adddocument", ConnectString, True)

            With MyData
                .Add("@username", UserName)
                .Add("@id", pintPackageID)
                .Add("@DocumentID", intDocumentID)
                ObjDataSet = .Execute(Database.ResultType.DataSet, False, True)
                ' If the procedure returns no table or no row, this indexing throws and the Catch
                ' yields 0. For example, an empty result gives 0, while a first cell of 57 gives
                ' 57.
                iID = ObjDataSet.Tables(0).Rows(0).Item(0)

            End With
        Catch ex As Exception
            ' Every exception, including a failed connection, ends here, so callers receive 0
            ' instead of an error.
            iID = 0
        End Try
        Return iID
    End Function
    Public Sub DeleteDocumentPackageDocument(ByVal pintPackageID As Integer, ByVal intDocumentID As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_deletedocument", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            .Add("@DocumentID", intDocumentID)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

    Public Sub SetRecipientTeamLeader(ByVal pintPackageID As Integer, ByVal intContactID As Integer, ByVal intIsLeader As Integer)
        Dim ObjDataSet As DataSet
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_set_teamleader", ConnectString, True)
        With MyData
            .Add("@username", UserName)
            .Add("@id", pintPackageID)
            .Add("@ContactID", intContactID)
            .Add("@IsLeader", intIsLeader)
            ObjDataSet = .Execute(Database.ResultType.Scalar, False, True)
        End With
    End Sub

    ''' <summary>
    ''' Sends the package XML and the source package ID to the save-as-new procedure, then returns
    ''' its scalar result as an Integer.
    ''' </summary>
    Public Function DocumentPackageSaveAsNew(ByVal pintObjectId As Integer, ByVal pXML As String) As Integer
        Dim intReturn As Integer
        Dim MyData As Database

        MyData = New Database("p_obj_document_package_saveasnew", ConnectString, True)
        With MyData
            .Add("@username", UserName)
            .Add("@XML", pXML)
            .Add("@id", pintObjectId)
            intReturn = .Execute(Database.ResultType.Scalar, False, True)
        End With

        Return intReturn
    End Function
End Class
End Namespace
