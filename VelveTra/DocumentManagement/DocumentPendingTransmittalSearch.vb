Imports System.Web.UI.WebControls
Imports System.Xml
Imports VelveTra.Support

Namespace DocumentManagement
''' <summary>
''' Only the search procedure is specific to pending transmittals. Insert, update, delete and
''' get-by-ID use the transmittal procedures and table aliases.
''' </summary>
Public Class DocumentPendingTransmittalSearch
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Passes the user name and connection string to the base class, then sets the transmittal
    ''' table aliases and procedure names, so only the search call reaches a pending-specific
    ''' procedure.
    ''' </summary>
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "DocumentTransmittal"
        TableAlias2 = "DocumentTransmittal_Meta"
        TableAlias3 = ""
        TableAlias4 = ""
        TableAlias5 = ""
        TableAlias6 = ""

        TableAliasSearch = "DocumentTransmittal"

        StoredProcInsert = "p_obj_document_transmittal_insert"
        StoredProcUpdate = "p_obj_document_transmittal_update"
        StoredProcDelete = "p_obj_document_transmittal_delete"
        StoredProcSearch = "p_obj_document_pending_transmittal_search"

        StoredProcGetByID = "p_obj_document_transmittal_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_document_transmittal_deletebyid"

    End Sub

    ''' <summary>
    ''' Sends the whole DataSet as one XML string, with the current user name and the resend value,
    ''' to p_obj_document_pending_resend in a single call; as a Sub it returns nothing to the
    ''' caller.
    ''' </summary>
    Public Sub SetPendingResend(ByVal objDataSet As DataSet, ByVal pIntResend As Integer)

        Dim MyData As Database
        Dim MyResultSet As Object
        Dim objresult As DataSet


        ' A new Database object is built on every call, using the ConnectString inherited from the
        ' base class.
        MyData = New Database("p_obj_document_pending_resend", ConnectString, True)

        With MyData
            .Add("@username", UserName)
            ' A DataSet of Nothing raises a NullReferenceException here, before the procedure is
            ' executed.
            .Add("@xml", objDataSet.GetXml)
            .Add("@resend", pIntResend)
            MyResultSet = .Execute(Database.ResultType.Scalar, False, True)

        End With

    End Sub

End Class
End Namespace
