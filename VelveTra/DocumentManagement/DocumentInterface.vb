' Manages document import interfaces and runs a staged import. Insert and Update are overridden so
' that, besides the record's XML, the Script value from the first row is sent as its own
' parameter. The import itself is a sequence of procedure calls linked by one session GUID.
' GetInterfaceParse stages the incoming XML, UpdateInterfaceParse resends edited rows,
' FinishImport runs the insert step for the contract, and ClearImport runs the delete step for
' that session.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace DocumentManagement
Public Class DocumentInterface
    Inherits BaseBusinessObject
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "DocumentInterface"
        TableAlias2 = "DocumentInterface_Meta"
        TableAliasSearch = "DocumentInterface"

        StoredProcInsert = "p_obj_document_interface_insert"
        StoredProcUpdate = "p_obj_document_interface_update"
        StoredProcDelete = "p_obj_document_interface_delete"
        StoredProcSearch = "p_obj_document_interface_search"
        StoredProcGetByID = "p_obj_document_interface_getbyid"
        StoredProcDeleteByID = "p_obj_document_interface_deletebyid"
        StoredProcExport = "p_obj_document_interface_export"
        StoredProcImport = "p_obj_document_interface_import"
    End Sub

    ''' <summary>
    ''' Returns 0 without calling the database when no insert procedure is set, because Exit
    ''' Function leaves the Integer result at its default. The first table must have at least one
    ''' row with a Script column; otherwise Rows(0) or Item throws before the call.
    ''' </summary>
    Public Overrides Function Insert(ByVal tobjDataSet As DataSet) As Integer
        If Me.StoredProcInsert = "" Then Exit Function

        Dim lobjDatabase As New Database(Me.StoredProcInsert, Me.ConnectString, True)
        lobjDatabase.Add("@UserName", Me.UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml())
        lobjDatabase.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item("Script"))
        Return lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function

    ''' <summary>
    ''' The argument is typed Object, so GetXml and Tables are bound at run time, and an argument
    ''' without them throws MissingMemberException. Like Insert, this needs a Script column in the
    ''' first row of the first table.
    ''' </summary>
    Public Overrides Sub Update(ByVal tobjDataSet As Object)
        'Update the records in the database
        If Me.StoredProcUpdate = "" Then Exit Sub

        Dim lobjDatabase As New Database(Me.StoredProcUpdate, ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml())
        lobjDatabase.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item("Script"))
        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Stages an import for a contract and interface under pSessionGUID and returns the staged rows
    ''' in a table named DocumentInterfaceParse; the three revision arguments are passed through as
    ''' integers.
    ''' </summary>
    Public Function GetInterfaceParse(ByVal pXML As String, ByVal pContractID As Integer, ByVal pDocumentInterfaceID As Integer, ByVal pRevisionIndex As Integer, ByVal pRevisionFileSize As Integer, ByVal pRevisionDate As Integer, ByVal pSessionGUID As String) As DataSet

        Dim lobjDatabase As New Database("p_obj_document_interface_parse", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", pXML)
        lobjDatabase.Add("@contractID", pContractID)
        lobjDatabase.Add("@documentinterfaceID", pDocumentInterfaceID)
        lobjDatabase.Add("@revisionIndex", pRevisionIndex)
        lobjDatabase.Add("@revisionFileSize", pRevisionFileSize)
        lobjDatabase.Add("@revisionDate", pRevisionDate)
        lobjDatabase.Add("@sessionGUID", pSessionGUID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "DocImport"
        lobjDataSet.Tables(0).TableName = "DocumentInterfaceParse"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Resends staged rows under the same session and contract and returns the refreshed table,
    ''' using the same names as GetInterfaceParse.
    ''' </summary>
    Public Function UpdateInterfaceParse(ByVal pXML As String, ByVal pRevisionIndex As Integer, ByVal pRevisionFileSize As Integer, ByVal pRevisionDate As Integer, ByVal pContractID As Integer, ByVal pSessionGUID As String) As DataSet
        'Update the records in the database
        Dim lobjDatabase As New Database("p_obj_document_interface_parse_update", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", pXML)
        lobjDatabase.Add("@revisionIndex", pRevisionIndex)
        lobjDatabase.Add("@revisionFileSize", pRevisionFileSize)
        lobjDatabase.Add("@revisionDate", pRevisionDate)
        lobjDatabase.Add("@contractID", pContractID)
        lobjDatabase.Add("@sessionGUID", pSessionGUID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "DocImport"
        lobjDataSet.Tables(0).TableName = "DocumentInterfaceParse"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Runs the final insert step for the session's staged rows; pBlnUpdateDates is passed as a
    ''' Boolean flag, and the procedure's result comes back named DocumentFinish.
    ''' </summary>
    Public Function FinishImport(ByVal pContractID As Integer, ByVal pSessionGUID As String, ByVal pBlnUpdateDates As Boolean) As DataSet

        Dim lobjDatabase As New Database("p_obj_document_interface_parse_insert", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@contractID", pContractID)
        lobjDatabase.Add("@sessionGUID", pSessionGUID)
        lobjDatabase.Add("@updatedates", pBlnUpdateDates)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "DocumentFinish"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Deletes the rows staged under pSessionGUID.
    ''' </summary>
    Public Sub ClearImport(ByVal pSessionGUID As String)

        Dim lobjDatabase As New Database("p_obj_document_interface_parse_delete", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@sessionGUID", pSessionGUID)

        Dim lintValue As Integer = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub


    ''' <summary>
    ''' Stores the path last used for an interface's import.
    ''' </summary>
    Public Sub SaveLastImportPath(ByVal interfaceID As Integer, ByVal filePath As String)
        Dim lobjDatabase As New Database("p_obj_document_interface_save_path", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@DocumentInterfaceID", interfaceID)
        lobjDatabase.Add("@FilePath", filePath)

        Dim lintValue As Integer = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub


End Class
End Namespace
