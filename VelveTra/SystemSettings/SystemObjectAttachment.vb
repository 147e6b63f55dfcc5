' Stores file attachments for system objects, sending the file image as its own parameter beside
' the row XML. Insert and Update override the inherited versions and skip the database call when
' their procedure name is empty. A GetByID overload finds an attachment by owning object ID and
' key instead of its own ID.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class SystemObjectAttachment
    Inherits BaseBusinessObject

    Protected SystemObjectName As String = ""

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemObjectAttachment"
        Me.TableAlias2 = ""
        Me.TableAliasSearch = "SystemObjectAttachment"
        Me.StoredProcInsert = "p_obj_systemobjectattachment_insert"
        Me.StoredProcUpdate = "p_obj_systemobjectattachment_update"
        Me.StoredProcDelete = "p_obj_systemobjectattachment_delete"
        Me.StoredProcSearch = "p_obj_systemobjectattachment_search"
        Me.StoredProcGetByID = "p_obj_systemobjectattachment_getbyid"
    End Sub


    Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer
        If StoredProcInsert = "" Then
            Return Nothing
        End If

        Dim objDB As New Database(StoredProcInsert, ConnectString, True)
        objDB.Add("@UserName", UserName)
        objDB.Add("@FileImage", tobjDataSet.Tables(0).Rows(0)("FileImage"))
        tobjDataSet.Tables(0).Rows(0)("FileImage") = ""
        objDB.Add("@XML", tobjDataSet.GetXml)
        Return objDB.Execute(Database.ResultType.Scalar, False, True)
    End Function

    Public Overrides Sub Update(ByVal tobjDataSet)
        If StoredProcUpdate = "" Then
            Exit Sub
        End If

        Dim objDB As New Database(StoredProcUpdate, ConnectString, True)
        objDB.Add("@UserName", UserName)
        objDB.Add("@XML", tobjDataSet.GetXml)
        objDB.Add("@FileImage", tobjDataSet.Tables(0).Rows(0)("FileImage"))
        objDB.Execute(Database.ResultType.Scalar, False, True)
    End Sub


    ''' <summary>
    ''' Looks up the attachment by the owning object's ID and key. The DataSet is named
    ''' SystemObjectAttachmentObject, and its tables are renamed through the inherited
    ''' RenameDataTables.
    ''' </summary>
    Public Overloads Function GetByID(ByVal tintSystemObjectID As Integer, ByVal tintSystemObjectKey As Integer) As System.Data.DataSet
        Dim objDB As New Database("p_obj_systemobjectattachment_getbykey", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@SystemObjectID", tintSystemObjectID)
        objDB.Add("@SystemObjectKey", tintSystemObjectKey)
        Dim dtsGetByID As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        dtsGetByID.DataSetName = Me.TableAlias1 & "Object"

        'rename the default tables and columns names
        Me.RenameDataTables(dtsGetByID)
        Return dtsGetByID
    End Function

End Class
End Namespace
