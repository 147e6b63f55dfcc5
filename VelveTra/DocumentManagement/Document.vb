' Wraps the document tables and their stored procedures for one user and connection. The
' constructor names the tables and the CRUD procedures the base business object works with. Every
' other method builds a Database call that starts with the inherited UserName, adds its own
' parameters, executes, and then names the resulting DataSet or returns the scalar. File content
' moves in both directions: InsertFile compresses a file from disk and stores it against a
' revision ID, while GetFile, GetFileByName and GetFileByFileName read the stored bytes back,
' decompress them and write them into a folder. GetDependantFiles combines one lookup with
' repeated GetFile calls.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace DocumentManagement
Public Class Document
    Inherits BaseBusinessObject

    ''' <summary>
    ''' Fills the inherited alias and procedure-name fields; no fourth table alias and no import or
    ''' export procedure are set, so those stay empty strings for this object.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "Document"
        TableAlias2 = "Document_Meta"
        TableAlias3 = "DocumentCastReference"

        TableAlias4 = ""
        TableAliasSearch = "Document"

        StoredProcInsert = "p_obj_document_insert"
        StoredProcUpdate = "p_obj_document_update"
        StoredProcDelete = "p_obj_document_delete"
        StoredProcSearch = "p_obj_document_search"
        StoredProcGetByID = "p_obj_document_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_document_deletebyid"
    End Sub

    ''' <summary>
    ''' Links documents to a contract through a single procedure call keyed on the contract ID;
    ''' nothing is returned to the caller.
    ''' </summary>
    Public Sub LinkContractManagement(ByVal pIntContractID As Integer)
        Dim lobjDatabase As New Database("p_obj_document_contractmanagement_link", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", pIntContractID)
        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Records a new revision of a document: every argument goes straight to the procedure, and the
    ''' file size and both file dates are sent unparsed, as the strings the caller supplies. The
    ''' scalar the procedure returns becomes the Integer result, so a value that cannot convert to
    ''' Integer raises an exception here.
    ''' </summary>
    Public Function AddRevised(ByVal intDocumentID As Integer, _
                               ByVal intDocumentRevisionID As Integer, _
                               ByVal intRevisionCodeID As Integer, _
                               ByVal intStatusID As Integer, _
                               ByVal strFileName As String, _
                               ByVal strRevisedBy As String, _
                               ByVal strDetails As String, _
                               ByVal pFileSize As String, _
                               ByVal pFileCreatedOn As String, _
                               ByVal pFileUpdatedOn As String) As Integer

        Dim lobjDatabase As New Database("p_obj_document_revisor_update", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@documentID", intDocumentID)
        lobjDatabase.Add("@documentrevisionID", intDocumentRevisionID)
        lobjDatabase.Add("@revisioncodeID", intRevisionCodeID)
        lobjDatabase.Add("@statusID", intStatusID)
        lobjDatabase.Add("@filename", strFileName)
        lobjDatabase.Add("@revisedby", strRevisedBy)
        lobjDatabase.Add("@reviseddetails", strDetails)
        lobjDatabase.Add("@filesize", pFileSize)
        lobjDatabase.Add("@filecreatedon", pFileCreatedOn)
        lobjDatabase.Add("@fileupdatedon", pFileUpdatedOn)

        AddRevised = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function

    ''' <summary>
    ''' Asks the database for the revision code that follows strCurrentCode. The code is trimmed
    ''' first, so " B " and "B" give the same answer, and a Nothing argument throws
    ''' NullReferenceException at Trim. The scalar comes back untyped, as Object.
    ''' </summary>
    Public Function GetNewRevision(ByVal strCurrentCode As String) As Object

        Dim lobjDatabase As New Database("p_obj_document_new_revision", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@CurrentRevisionCode", strCurrentCode.Trim)

        GetNewRevision = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function

    ''' <summary>
    ''' Sends edited document rows in one batch; the three Short flags default to 0 and are passed
    ''' through as given.
    ''' </summary>
    Public Sub BatchUpdate(ByVal tobjDataSet As DataSet,
                           Optional ByVal AutoRevision As Short = 0,
                           Optional ByVal CopyRevised As Short = 0,
                           Optional ByVal AppendNotes As Short = 0)

        Dim lobjDatabase As New Database("p_obj_document_batchupdate", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        ' GetXml serializes the current row values of every table in the DataSet without its
        ' schema, so the procedure receives all rows in one XML string.
        lobjDatabase.Add("@XML", tobjDataSet.GetXml())
        lobjDatabase.Add("@AutoRevision", AutoRevision)
        lobjDatabase.Add("@CopyRevised", CopyRevised)
        lobjDatabase.Add("@AppendNotes", AppendNotes)
        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Sends the same XML batch as BatchUpdate, but through the status procedure; only the username
    ''' and the XML are added as parameters here.
    ''' </summary>
    Public Sub BatchUpdateStatus(ByVal tObjDataSet As DataSet,
                           Optional ByVal AutoRevision As Short = 0,
                           Optional ByVal CopyRevised As Short = 0,
                           Optional ByVal AppendNotes As Short = 0)

        Dim lobjDatabase As New Database("p_obj_document_batchupdate_status", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", tObjDataSet.GetXml())
        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Stores a file's content against a document revision. Only the name part of the path is
    ''' saved, so a full name ending in \Drawings\A-101.dwg is stored as A-101.dwg. The bytes are
    ''' compressed from the full path, so the file must exist and be readable when this runs.
    ''' </summary>
    Public Sub InsertFile(ByVal intDocumentRevisionID As Integer, ByVal strFullFileName As String)
        Dim strFileName As String = System.IO.Path.GetFileName(strFullFileName)
        Dim bytFile As Byte() = DocumentCompresssion.CompressStream(strFullFileName)
        Dim lobjDatabase As New Database("p_obj_document_file_insert", ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ID", intDocumentRevisionID)
        lobjDatabase.Add("@filename", strFileName)
        lobjDatabase.Add("@File", bytFile)
        Dim lInt As Integer = lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Returns the stored file row for a revision as a DataSet named File, without decompressing
    ''' anything; the overload below does the decompress-and-save step.
    ''' </summary>
    Public Function GetFile(ByVal intDocumentRevisionID As Integer) As DataSet
        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_file_get", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@id", intDocumentRevisionID)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "File"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Saves a revision's file into strSaveToPath and returns the full path written. It returns an
    ''' empty string when the procedure gives no rows or when decompression or writing fails. A
    ''' missing trailing backslash is added first, so "C:\Temp" with file name A.pdf gives
    ''' "C:\Temp\A.pdf"; WriteAllBytes overwrites an existing file of that name.
    ''' </summary>
    Public Function GetFile(ByVal intDocumentRevisionID As Integer, ByVal strSaveToPath As String) As String
        Dim bytFile As Byte()
        Dim strFullFileName As String = ""
        Dim intMaxFileSize As Integer = 4000
        Dim lobjDatabase As New Database("p_obj_document_file_get", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@id", intDocumentRevisionID)
        Using lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
            lobjDataSet.DataSetName = "File"

            'Return the File to strSaveToPath

            If Not strSaveToPath.EndsWith("\") Then strSaveToPath += "\"

            ' Only the first returned row is used; any further rows are ignored.
            If lobjDataSet.Tables(0).Rows.Count > 0 Then

                strFullFileName = strSaveToPath + lobjDataSet.Tables(0).Rows(0)("FileName").ToString()

                ' A DBNull in the File column raises InvalidCastException here, outside the Try,
                ' so it reaches the caller instead of producing an empty return.
                bytFile = CType(lobjDataSet.Tables(0).Rows(0)("File"), Byte())

                ' Failures in decompression or in writing the file are swallowed and reported only
                ' by the empty path returned.
                Try
                    Dim decompressed As Byte() = DocumentCompresssion.DecompressStream(bytFile)
                    System.IO.File.WriteAllBytes(strFullFileName, decompressed)
                    System.GC.Collect()

                Catch ex As Exception
                    strFullFileName = ""

                End Try

            End If
        End Using
        Return strFullFileName

    End Function

    Public Function GetDrawingStatus(ByVal intContractID As Integer, _
                                     ByVal strDrawingName As String, _
                                     ByVal intDocumentKindID As Integer, _
                                     ByVal DocumentTypeID As Integer, ByVal ID As Integer) As DataSet

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_get_status", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", intContractID)
        lobjDatabase.Add("@DrawingName", strDrawingName)
        lobjDatabase.Add("@DocumentKindID", intDocumentKindID)
        lobjDatabase.Add("@DocumentTypeID", DocumentTypeID)
        lobjDatabase.Add("@DrawingID", ID)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        ' Rename tables
        lobjDataSet.Tables(0).TableName = "Document"
        lobjDataSet.Tables(1).TableName = "DocumentRevision"
        lobjDataSet.Tables(2).TableName = "DocumentRevisionTransmittal"
        ' The relations are added with createConstraints False, so no unique or foreign key
        ' constraints are created and child rows without a matching parent are accepted. Callers
        ' can walk from Document to DocumentRevision to DocumentRevisionTransmittal with
        ' GetChildRows and these relation names.
        lobjDataSet.Relations.Add("DocumentRevision", lobjDataSet.Tables("Document").Columns("DocumentID"), lobjDataSet.Tables("DocumentRevision").Columns("DocumentID"), False)
        lobjDataSet.Relations.Add("DocumentRevisionTransmittal", lobjDataSet.Tables("DocumentRevision").Columns("DocumentRevisionID"), lobjDataSet.Tables("DocumentRevisionTransmittal").Columns("DocumentRevisionID"), False)

        Return lobjDataSet

    End Function


    Public Function GetSummary() As DataSet

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_rpt_documentmanagement_summary_report", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@p1", -1)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "Summary"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Fetches overdue documents; the username is the only parameter.
    ''' </summary>
    Public Function GetOverdues() As DataSet

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_get_overdues", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "Overdues"

        Return lobjDataSet

    End Function

    ''' <summary>
    ''' Looks a file up by name within a contract and document kind, with three outcomes. No rows
    ''' returns an empty string. A first row with Ret equal to 1 decompresses File into
    ''' strSaveToPath and returns the full path, or an empty string if that fails. Any other Ret
    ''' returns that row's FileName text as is, with nothing written to disk.
    ''' </summary>
    Public Function GetFileByFileName(ByVal intContractID As Integer, _
                                      ByVal Name As String, _
                                      ByVal intDocumentKindID As Integer, _
                                      ByVal strSaveToPath As String) As String

        Dim bytFile As Byte()
        Dim intMaxFileSize As Integer = 4000
        Dim lobjDatabase As New Database("p_obj_document_get_file_by_file_name", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", intContractID)
        lobjDatabase.Add("@name", Name)
        lobjDatabase.Add("@DocumentKindID", intDocumentKindID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "File"

        'Return the File to strSaveToPath

        Dim strFullFileName As String = ""

        If lobjDataSet.Tables(0).Rows.Count > 0 Then

            If lobjDataSet.Tables(0).Rows(0)("Ret") = 1 Then


                ' The trailing backslash is added only on this branch, so the Else branch below
                ' returns FileName without any folder prefix.
                If Not strSaveToPath.EndsWith("\") Then strSaveToPath += "\"
                strFullFileName = strSaveToPath + lobjDataSet.Tables(0).Rows(0)("FileName").ToString()
                bytFile = CType(lobjDataSet.Tables(0).Rows(0)("File"), Byte())

                Try
                    Dim decompressed As Byte() = DocumentCompresssion.DecompressStream(bytFile)
                    System.IO.File.WriteAllBytes(strFullFileName, decompressed)

                Catch ex As Exception
                    strFullFileName = ""

                End Try
            Else
                strFullFileName = lobjDataSet.Tables(0).Rows(0)("FileName").ToString
            End If
        Else
            strFullFileName = ""
        End If

        Return strFullFileName

    End Function

    ''' <summary>
    ''' Fetches every file named in a semicolon-separated list into pstrTempDir. The names become
    ''' rows of a one-column Dependant table, which is sent as XML with the contract ID, and each
    ''' returned DocumentRevisionID is then saved through GetFile. Split keeps empty pieces, so
    ''' "a.dwg;b.dwg;" produces three rows, the last with an empty name.
    ''' </summary>
    Public Sub GetDependantFiles(ByVal pDependantFiles As String, ByVal pintContractID As Integer, ByVal pstrTempDir As String)
        Dim larrDependantFiles As String()
        Dim lobjDataSet As New DataSet
        Dim lobjDataTable As New DataTable("Dependant")
        lobjDataTable.Columns.Add("FileName", GetType(String))

        larrDependantFiles = Split(pDependantFiles, ";")

        Dim lobjDataRow As DataRow
        Dim lstrDependantFile As String
        For Each lstrDependantFile In larrDependantFiles
            lobjDataRow = lobjDataTable.NewRow
            lobjDataRow("FileName") = lstrDependantFile
            lobjDataTable.Rows.Add(lobjDataRow)
        Next

        lobjDataSet.Tables.Add(lobjDataTable)

        Dim lobjDatabase As New Database("p_obj_document_get_dependant_files", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", pintContractID)
        lobjDatabase.Add("@XML", lobjDataSet.GetXml.ToString)

        Dim lobjDataSetResult As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSetResult.DataSetName = "File"

        ' When nothing matches, the method returns before touching the file system, so the folder
        ' is created only when at least one file will be written.
        If lobjDataSetResult.Tables(0).Rows.Count = 0 Then Exit Sub

        If Not IO.Directory.Exists(pstrTempDir) Then
            IO.Directory.CreateDirectory(pstrTempDir)
        End If

        ' GetFile's returned path is discarded, so a file that fails to decompress or write is
        ' skipped without stopping the loop.
        For Each lobjDataRow In lobjDataSetResult.Tables(0).Rows
            GetFile(CType(lobjDataRow("DocumentRevisionID"), Integer), pstrTempDir)
        Next

    End Sub

    ''' <summary>
    ''' Uses the same lookup procedure as GetFileByName but returns only the DocumentRevisionID of
    ''' the first row, without fetching or writing the file. The result is 0 when there are no rows
    ''' or when the first column of the first row is DBNull.
    ''' </summary>
    Public Function GetFileByNameID(ByVal intContractID As Integer, _
                                    ByVal Name As String, _
                                      ByVal intDocumentKindID As Integer, _
                                      Optional ByVal DocumentTypeID As Integer = 0, _
                                      Optional ByVal ID As Integer = 0) As Integer

        Dim intMaxFileSize As Integer = 4000
        Dim lobjDatabase As New Database("p_obj_document_get_file_by_name", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", intContractID)
        lobjDatabase.Add("@name", Name)
        lobjDatabase.Add("@DocumentKindID", intDocumentKindID)
        lobjDatabase.Add("@DocumentTypeID", DocumentTypeID)
        lobjDatabase.Add("@ID", ID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "File"

        GetFileByNameID = 0

        If lobjDataSet.Tables(0).Rows.Count > 0 Then
            If Not IsDBNull(lobjDataSet.Tables(0).Rows(0)(0)) Then
                GetFileByNameID = lobjDataSet.Tables(0).Rows(0)("DocumentRevisionID")
            End If
        End If

    End Function

    ''' <summary>
    ''' Sends the same name, kind, type and ID parameters as GetFileByName to a details procedure
    ''' and returns the result unchanged, named ContractDetails.
    ''' </summary>
    Public Function GetDocumentContractDetails(ByVal intContractID As Integer, _
                                                  ByVal Name As String, _
                                                  ByVal intDocumentKindID As Integer, _
                                                  Optional ByVal DocumentTypeID As Integer = 0, _
                                                  Optional ByVal ID As Integer = 0) As DataSet

        Dim intMaxFileSize As Integer = 4000
        Dim lobjDatabase As New Database("p_obj_document_get_contract_details", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", intContractID)
        lobjDatabase.Add("@name", Name)
        lobjDatabase.Add("@DocumentKindID", intDocumentKindID)
        lobjDatabase.Add("@DocumentTypeID", DocumentTypeID)
        lobjDatabase.Add("@ID", ID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "ContractDetails"

        Return lobjDataSet
    End Function

    ''' <summary>
    ''' Gives the same three-way result as GetFileByFileName: empty, a saved path, or the raw
    ''' FileName text, depending on Ret. It goes through the by-name procedure, which also takes
    ''' DocumentTypeID and ID, both defaulting to 0.
    ''' </summary>
    Public Function GetFileByName(ByVal intContractID As Integer, _
                                      ByVal Name As String, _
                                      ByVal intDocumentKindID As Integer, _
                                      ByVal strSaveToPath As String, _
                                      Optional ByVal DocumentTypeID As Integer = 0, _
                                      Optional ByVal ID As Integer = 0) As String

        Dim bytFile As Byte()
        Dim intMaxFileSize As Integer = 4000
        Dim lobjDatabase As New Database("p_obj_document_get_file_by_name", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ContractID", intContractID)
        lobjDatabase.Add("@name", Name)
        lobjDatabase.Add("@DocumentKindID", intDocumentKindID)
        lobjDatabase.Add("@DocumentTypeID", DocumentTypeID)
        lobjDatabase.Add("@ID", ID)

        Dim lobjDataSet As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "File"

        'Return the File to strSaveToPath

        Dim strFullFileName As String = ""

        If lobjDataSet.Tables(0).Rows.Count > 0 Then

            If lobjDataSet.Tables(0).Rows(0)("Ret") = 1 Then
                If Not strSaveToPath.EndsWith("\") Then strSaveToPath += "\"
                strFullFileName = strSaveToPath + lobjDataSet.Tables(0).Rows(0)("FileName").ToString()
                bytFile = CType(lobjDataSet.Tables(0).Rows(0)("File"), Byte())

                Try
                    Dim decompressed As Byte() = DocumentCompresssion.DecompressStream(bytFile)
                    System.IO.File.WriteAllBytes(strFullFileName, decompressed)

                Catch ex As Exception
                    strFullFileName = ""

                End Try
            Else
                strFullFileName = lobjDataSet.Tables(0).Rows(0)("FileName").ToString
            End If
        Else
            strFullFileName = ""
        End If

        Return strFullFileName

    End Function


    ''' <summary>
    ''' Returns a document's cast references as two tables. The procedure must return at least two
    ''' result sets, and callers must look the tables up by exactly the names set here.
    ''' </summary>
    Public Function GetCastReference(ByVal intDocumentID As Integer) As DataSet
        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_getcastreference", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@ID", intDocumentID)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        ' Rename tables
        lobjDataSet.DataSetName = "DocumentCastReference"
        lobjDataSet.Tables(0).TableName = "DocumentCastRefenece"
        lobjDataSet.Tables(1).TableName = "CastRefenece"

        Return lobjDataSet

    End Function


    ''' <summary>
    ''' Replaces a document's cast references with the rows of dtCastReference, sent as XML. The
    ''' table is copied because a DataTable can belong to only one DataSet: adding the caller's own
    ''' table would fail if it already sits in another set, and the copy leaves it untouched.
    ''' </summary>
    Public Sub UpdateCastReference(ByVal dtCastReference As DataTable, ByVal intDocumentID As Integer)

        Dim lobjDataSet As New DataSet
        lobjDataSet.Tables.Add(dtCastReference.Copy)

        Dim lobjDatabase As New Database("p_obj_document_updatecastreference", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@DocumentID", intDocumentID)
        lobjDatabase.Add("@XML", lobjDataSet.GetXml)
        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Returns where a revision's file is located, as a DataSet whose first table is renamed to
    ''' match the set name.
    ''' </summary>
    Public Function getFileLocation(ByVal intDocumentRevisionID As Integer) As DataSet

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_getfilelocation", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@DocumentRevisionID", intDocumentRevisionID)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "DocumentLocaion"

        lobjDataSet.Tables(0).TableName = "DocumentLocaion"

        Return lobjDataSet

    End Function

End Class
End Namespace
