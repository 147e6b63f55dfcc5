' Provides the shared data-access base for business objects: subclasses fill in table aliases and
' stored procedure names, and the public methods turn DataSets or IDs into calls on the Database
' helper. Record data travels to the server as DataSet XML in an @XML parameter, always alongside
' @UserName, and result DataSets come back with their tables renamed from the alias fields.
' TableAlias1 ties most features together: it is the object name for permission checks, the
' element name that Import looks for, part of the import log file names, and the @SystemObjectName
' for user-field and user-restriction calls. Import reads a file, sends its records in batches and
' reports progress through the three events. The user-field methods convert between a single wide
' database row of fixed String, Float, DateTime and Bool slots and one row per field.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Text
Imports VelveTra.Support.DataTypes
Imports VelveTra.Support

Namespace Base


''' <summary>
''' Subclasses must set the alias and stored procedure fields, usually in their constructor, before
''' any method runs. Any procedure name left empty makes the matching method throw, so each subclass
''' turns on only the operations it assigns.
''' </summary>
Public MustInherit Class BaseBusinessObject

    Protected TableAlias1 As String = ""
    Protected TableAlias2 As String = ""
    Protected TableAlias3 As String = ""
    Protected TableAlias4 As String = ""
    Protected TableAlias5 As String = ""
    Protected TableAlias6 As String = ""
    Protected TableAlias7 As String = ""
    Protected TableAlias8 As String = ""
    Protected TableAlias9 As String = ""
    Protected TableAlias10 As String = ""
    Protected TableAlias11 As String = ""
    Protected TableAlias12 As String = ""
    ''' <summary>
    ''' Search uses this name for its first result table, in place of TableAlias1.
    ''' </summary>
    Protected TableAliasSearch As String = ""
    ''' <summary>
    ''' An empty procedure name marks the operation as unsupported, and its method throws before any
    ''' database work.
    ''' </summary>
    Protected StoredProcInsert As String = ""
    Protected StoredProcUpdate As String = ""
    Protected StoredProcDelete As String = ""
    ''' <summary>
    ''' This field is Public while the other procedure names are Protected, so outside code can read
    ''' or replace the search procedure.
    ''' </summary>
    Public StoredProcSearch As String = ""
    Protected StoredProcGetByID As String = ""
    Protected StoredProcDeleteByID As String = ""
    Protected StoredProcImport As String = ""
    Protected StoredProcExport As String = ""


    'server-side state
    Protected ReadOnly ConnectString As String
    ''' <summary>
    ''' Both values are set only by the two-argument constructor and are sent with every database
    ''' call. With the default constructor they stay Nothing.
    ''' </summary>
    Protected ReadOnly UserName As String

    'events
    Public Event ImportXMLEventNotification(ByVal iTotalRecord As Integer, ByVal iRecordImported As Integer, ByVal iDuplicateRecords As Integer, ByVal iRecordFailed As Integer)
    ''' <summary>
    ''' Raised by Import with the position reached in the file, which is the count of nodes taken so
    ''' far, plus the error text from column 1 of the procedure's result.
    ''' </summary>
    Public Event ImportXMLEventErrorNotification(ByVal iRecordNumber As Integer, ByVal strErrorString As String)
    ''' <summary>
    ''' Raised by Import when the procedure reports status 2 for a batch.
    ''' </summary>
    Public Event ImportXMLEventDuplicateNotification(ByVal iRecordNumber As Integer)
    ''' <summary>
    ''' Defaults to True, so Insert, Update and Delete remove metadata tables unless a caller turns
    ''' this off.
    ''' </summary>
    Private mDeleteMetadataOnSave As Boolean = True
#Region " Security enumerations "

    Public Enum enuPermissionType
        Administrator
        Read
        Insert
        Update
        Delete
    End Enum

    ''' <summary>
    ''' VerifyUserPermissions1 sends the member name as text through ToString, so renaming a member
    ''' changes the value the permission procedure receives.
    ''' </summary>
    Public Enum enuSystemAction
        Admin
        Read
        Insert
        Update
        Delete
        DefineCustomFields
        StartStop
        Move
        ShowHideColumns
        SetUserRestriction
        Undo
        UnRelease
        Reopen
        AlterCostCodes
        UpdateCustomFieldValues
        ChangeFilter
        ChangeEmployee
        SpecifyReturnedOffcuts
    End Enum

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Leaves ConnectString and UserName as Nothing, so any database method called on an object
    ''' built this way passes no connection string.
    ''' </summary>
    Public Sub New()
        'default constructor 
    End Sub

    ''' <summary>
    ''' Both fields are ReadOnly, so this is the only place they can be given values.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New()
        UserName = tstrUserName
        ConnectString = tstrConnectString
    End Sub

#End Region

    ''' <summary>
    ''' Overridable, so a subclass can report a different name to VerifyUserPermissions1 than its
    ''' first table alias.
    ''' </summary>
    Public Overridable ReadOnly Property GetBusinessObjectName() As String
        Get
            Return TableAlias1
        End Get
    End Property

#Region " Data Access functions "
    ''' <summary>
    ''' Read by StripMetadata each time it runs, so a change takes effect on the next save call.
    ''' </summary>
    Public Property DeleteMetadataOnSave() As Boolean
        Get
            Return mDeleteMetadataOnSave
        End Get
        Set(ByVal value As Boolean)
            mDeleteMetadataOnSave = value
        End Set
    End Property
    Protected Sub StripMetadata(ByRef Pdataset As DataSet)
        If mDeleteMetadataOnSave = False Then Return

        ' Matches are gathered first and removed afterwards, because removing tables while a For
        ' Each runs over Tables would invalidate the enumerator.
        Dim lstdctMeta As New List(Of DataTable)
        For Each dt As DataTable In Pdataset.Tables
            If dt.TableName.IndexOf("_Meta") > 0 Then lstdctMeta.Add(dt)
        Next
        For i As Integer = 0 To lstdctMeta.Count - 1
            Pdataset.Tables.Remove(lstdctMeta(i))
        Next
    End Sub
    
    ''' <summary>
    ''' Sends the whole DataSet as XML to the insert procedure and returns the procedure's scalar
    ''' result as an Integer. The caller's DataSet is changed in place: its Notes value gains
    ''' markers and its metadata tables are removed, and neither change is undone afterwards.
    ''' </summary>
    Public Overridable Function Insert(ByVal tobjDataSet As DataSet) As Integer

        If StoredProcInsert = "" Then
            Throw New Exception("This object does not support insert functionality")
        End If

        ' Only the first row of the first table is touched. For example, Notes "abc" becomes
        ' "|~abc|~" before the XML is built.
        If tobjDataSet.Tables(0).Columns.Contains("Notes") AndAlso tobjDataSet.Tables(0).Rows.Count > 0 Then
            tobjDataSet.Tables(0).Rows(0).Item("Notes") = "|~" & tobjDataSet.Tables(0).Rows(0).Item("Notes") & "|~"
        End If
        ' Runs after the Notes change, which only touches Tables(0). With metadata deletion on, a
        ' first table whose name contains "_Meta" after its first character would be gone before
        ' GetXml.
        StripMetadata(tobjDataSet)

        Dim tobjDatabase As New Database(StoredProcInsert, ConnectString, True)
        tobjDatabase.Add("@UserName", Me.UserName)
        tobjDatabase.Add("@XML", tobjDataSet.GetXml)

        ' Execute returns Object, and the Return converts it to Integer, so a non-numeric scalar
        ' fails at this point.
        Return tobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function

    ''' <summary>
    ''' The parameter has no declared type, so the Tables, Columns and GetXml calls below are late
    ''' bound and fail at run time if something other than a DataSet is passed. The Notes markers
    ''' are added as in Insert, but here they are removed again if the save throws.
    ''' </summary>
    Public Overridable Sub Update(ByVal tobjDataSet)
        If StoredProcUpdate = "" Then Throw New Exception("This object does not support update functionality")
        'set linebreak for notes
        If tobjDataSet.Tables(0).Columns.Contains("Notes") Then
            If tobjDataSet.Tables(0).Rows.Count > 0 Then
                tobjDataSet.Tables(0).Rows(0).Item("Notes") = "|~" & tobjDataSet.Tables(0).Rows(0).Item("Notes") & "|~"
            End If
        End If
        Try
            StripMetadata(tobjDataSet)

            Dim tobjDatabase As New Database(StoredProcUpdate, ConnectString, True)
            tobjDatabase.Add("@UserName", UserName)
            tobjDatabase.Add("@XML", tobjDataSet.GetXml)
            tobjDatabase.Execute(Database.ResultType.Scalar, False, True)

        Catch ex As Exception
            ' Removing every "|~" returns the caller's Notes to its earlier text only when the
            ' original value held no "|~" of its own. The exception is then rethrown to the
            ' caller.
            If tobjDataSet.Tables(0).Columns.Contains("Notes") Then
                If tobjDataSet.Tables(0).Rows.Count > 0 Then
                    tobjDataSet.Tables(0).Rows(0).Item("Notes") = tobjDataSet.Tables(0).Rows(0).Item("Notes").ToString().Replace("|~", "")
                End If
            End If
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Like Update, takes an untyped parameter that must act like a DataSet. No Notes markers are
    ''' added here, but metadata tables are still removed first.
    ''' </summary>
    Public Overridable Sub Delete(ByVal tobjDataSet)

        If StoredProcDelete = "" Then Throw New Exception("This object does not support delete functionality")
        StripMetadata(tobjDataSet)

        Dim tobjDatabase As New Database(StoredProcDelete, ConnectString, True)
        tobjDatabase.Add("@UserName", UserName)
        tobjDatabase.Add("@XML", tobjDataSet.GetXml)
        tobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Overridable Sub Delete(ByVal tintEntityID As Integer)
        If StoredProcDeleteByID = "" Then Throw New Exception("Sorry, this object does not support this functionality")
        Dim tobjDatabase As New Database(StoredProcDeleteByID, ConnectString, True)
        tobjDatabase.Add("@username", UserName)
        tobjDatabase.Add("@id", tintEntityID)
        tobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Overridable Function Search(ByVal tarrParameters() As Object) As DataSet
        If StoredProcSearch = "" Then
            Throw New Exception("This object does not support Search functionality")
        End If

        Dim tobjDatabase As New Database(StoredProcSearch, ConnectString, True)
        Dim tobjDataSet As DataSet
        Dim tobjParameter As Object
        Dim tstrParameter As String
        Dim i As Integer

        tobjDatabase.Add("@username", UserName)
        ' IsDBNull is False for Nothing, so a Nothing slot is still passed on, while DBNull.Value
        ' leaves the parameter out.
        If Not IsDBNull(tarrParameters(0)) Then tobjDatabase.Add("@rows", tarrParameters(0))
        If Not IsDBNull(tarrParameters(1)) Then tobjDatabase.Add("@id", tarrParameters(1))
        If Not IsDBNull(tarrParameters(2)) Then
            tobjParameter = tarrParameters(2)
            ' Len of an empty string or of Nothing is 0, so a blank name is sent as "*", which the
            ' procedure receives in place of an empty filter.
            If Len(tobjParameter) = 0 Then tobjParameter = "*"
            tobjDatabase.Add("@name", tobjParameter)
        End If

        ' The parameter name is offset by two from the array index. For a five-element array,
        ' index 3 is sent as @p1 and index 4 as @p2.
        For i = 3 To tarrParameters.Length - 1
            tobjParameter = Nothing
            tstrParameter = "@p" & i - 2
            tobjParameter = tarrParameters(i)
            If Not IsDBNull(tobjParameter) Then
                If Len(tobjParameter) = 0 Then tobjParameter = "*"
                tobjDatabase.Add(tstrParameter, tobjParameter)
            End If
        Next
        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' Callers find the result set by TableAlias1 whether or not the table rename below
        ' applies.
        tobjDataSet.DataSetName = TableAlias1

        ' Only the first table is renamed. Later result tables keep their default names, unlike
        ' GetByID, which applies all twelve aliases.
        If tobjDataSet.Tables.Count >= 1 And TableAliasSearch <> "" Then
            tobjDataSet.Tables(0).TableName = TableAliasSearch
        End If

        Return tobjDataSet

    End Function

    Public Overridable Function Import(ByVal pXMLFileName As String, Optional pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
        If StoredProcImport = "" Then
            Throw New Exception("This object does not support Import functionality")
        End If
        Dim reader As IO.StreamReader = Nothing
        Dim sw As IO.StreamWriter
        Dim doc As XmlDocument
        Dim root As XmlElement
        Dim nodelist As XmlNodeList
        Dim node As XmlNode
        Dim recordcount As Integer
        Dim DuplicateCount As Integer
        Dim ErrorCount As Integer
        Dim i As Integer, batchcount As Integer, faildrecordCount As Integer, batchErrorMsg As String, parameterIndex As Integer, LogDirectory As String
        Dim strXMLErrors As String
        Dim strXMLDuplicates As String
        Dim strError As String
        Dim strDuplicate As String
        Dim success As Boolean = False
        Dim db As Database
        Dim pParameters(), pParameter As String, pParameterValue As Object
        Dim rtnds As DataSet
        Dim tstrXML As String


        Try
            ' The reader is opened as UTF-8. Any failure to open or parse the file is replaced by
            ' a generic "Invalid file format" exception, and the original error is discarded.
            reader = New IO.StreamReader(pXMLFileName, System.Text.Encoding.UTF8)
            doc = New XmlDocument
            ' With no resolver, XmlDocument does not fetch external DTDs or entities named by the
            ' file.
            doc.XmlResolver = Nothing
            doc.Load(reader)
        Catch ex As Exception
            Throw New Exception("Invalid file format")
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
        recordcount = 0
        ErrorCount = 0
        DuplicateCount = 0
        batchcount = 0

        ' The log folder sits under the user's local application data folder and is created on
        ' first use. Both log file names include TableAlias1, so each business object type has its
        ' own pair of files.
        If Not System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\") Then
            System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\")
        End If
        LogDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\"
        strXMLErrors = LogDirectory & "Import_" & TableAlias1 & "_Errors.xml"
        strXMLDuplicates = LogDirectory & "Import_" & TableAlias1 & "_Duplicates.xml"

        strError = String.Empty
        strDuplicate = String.Empty
        Try
            ' The XPath "//" plus the alias matches the element at any depth. The alias must
            ' therefore be a valid XML name, and a document with no matches leaves recordcount at
            ' 0, so no batches are sent.
            nodelist = doc.SelectNodes("//" & Me.TableAlias1)
            recordcount = nodelist.Count
            ' batchcount is a shared cursor into nodelist. With 5 nodes and pBatchSize 2, the
            ' passes take nodes 0-1, then 2-3, then 4, and batchcount reads 2, 4 and 5 after each
            ' pass.
            While batchcount < recordcount
                tstrXML = String.Empty
                For i = 1 To pBatchSize
                    tstrXML = tstrXML & nodelist(batchcount).OuterXml
                    batchcount += 1
                    ' Stops a short last batch at the end of the node list, so nodelist is never
                    ' indexed past recordcount - 1.
                    If batchcount = recordcount Then Exit For
                Next

                ' Skips the database call when the pass gathered no XML.
                If tstrXML = String.Empty Then Continue While

                db = New Database(StoredProcImport, Me.ConnectString, True)
                db.Add("@UserName", Me.UserName)
                ' Each batch becomes a single XML document with an Import root, so the procedure
                ' sees one to pBatchSize records per call.
                db.Add("@XML", "<Import>" & tstrXML & "</Import>")

                ' Unlike Search, numbering starts at the first array element: index 0 is sent as
                ' @p1. DBNull entries are skipped, and empty strings or Nothing become "*".
                If Not tarrParameters Is Nothing Then
                    For parameterIndex = 0 To tarrParameters.Length - 1
                        pParameterValue = Nothing
                        pParameter = "@p" & parameterIndex + 1
                        pParameterValue = tarrParameters(parameterIndex)
                        If Not IsDBNull(pParameterValue) Then
                            If Len(pParameterValue) = 0 Then pParameterValue = "*"
                            db.Add(pParameter, pParameterValue)
                        End If
                    Next
                End If

                ' A new Database object is built for every batch, so parameters never carry over
                ' from one batch to the next.
                rtnds = db.Execute(Database.ResultType.DataSet, False, True)

                If Not rtnds Is Nothing Then
                    ' Column 0 of the first row holds the status code, and column 1 holds the
                    ' message for statuses 1 and 3. Any other code is ignored and counted as
                    ' neither error nor duplicate.
                    Select Case CInt(rtnds.Tables(0).Rows(0)(0))
                        Case 0
                            RaiseEvent ImportXMLEventNotification(recordcount, batchcount, DuplicateCount, ErrorCount)
                        Case 1
                            RaiseEvent ImportXMLEventErrorNotification(batchcount, CStr(rtnds.Tables(0).Rows(0)(1)))
                            ' ErrorCount and DuplicateCount count batches, not records. With
                            ' pBatchSize 10, one rejected batch adds 1 here and logs all ten
                            ' records.
                            ErrorCount += 1
                            strError = strError & tstrXML
                        Case 2
                            RaiseEvent ImportXMLEventDuplicateNotification(batchcount)
                            DuplicateCount += 1
                            strDuplicate = strDuplicate & tstrXML
                        Case 3
                            RaiseEvent ImportXMLEventErrorNotification(batchcount, CStr(rtnds.Tables(0).Rows(0)(1)))
                            ErrorCount += 1
                            strError = strError & tstrXML
                    End Select
                    ' Progress is reported after every batch, whatever its outcome. It passes
                    ' batchcount as the number of records handled, which includes failed and
                    ' duplicate batches.
                    RaiseEvent ImportXMLEventNotification(recordcount, batchcount, DuplicateCount, ErrorCount)
                End If
                rtnds = Nothing
                
            End While
            ' Reached only when the loop ends without an exception. Batches rejected by the
            ' procedure through status codes do not make the result False.
            success = True
        Catch ex As Exception
            ' The exception is shown in a message box rather than rethrown. Batches already sent
            ' stay sent, and the function returns False.
            MsgBox(ex.Message)
        Finally



            root = Nothing
            nodelist = Nothing
            node = Nothing
            ' Runs in Finally, so the batches logged so far are saved even when the loop stopped
            ' early. Each StreamWriter overwrites the file, so the logs hold only the latest run,
            ' with the raw record XML wrapped in an Errors or Duplicates root.
            If strError <> String.Empty Then
                sw = New IO.StreamWriter(strXMLErrors)
                sw.Write("<Errors>" & strError & "</Errors>")
                sw.Close()
            End If
            If strDuplicate <> String.Empty Then
                sw = New IO.StreamWriter(strXMLDuplicates)
                sw.Write("<Duplicates>" & strDuplicate & "</Duplicates>")
                sw.Close()
            End If
            sw = Nothing
        End Try
        Return success
    End Function

    Public Overridable Function Export(Optional ByVal pstrID As String = "") As String

        If StoredProcExport = "" Then
            Throw New Exception("This object does not support export functionality")
        End If
        Dim tstrXML As String = ""
        Dim tobjDatabase As Database

        tobjDatabase = New Database(StoredProcExport, ConnectString, True)

        tobjDatabase.Add("@username", Me.UserName)

        ' An empty string means "no ID", so the @ID parameter is left out instead of being sent
        ' blank.
        If pstrID <> "" Then
            tobjDatabase.Add("@ID", pstrID)
        End If

        ' LoadXml below needs a single well-formed document with one root, so a procedure
        ' returning several top-level elements makes this method throw.
        tstrXML = tobjDatabase.Execute(Database.ResultType.Xml, False, True)

        'get xml doc for formatting
        Dim xmlDoc As New XmlDocument
        Dim ms As New IO.MemoryStream
        ' The formatted output goes to an in-memory stream in UTF-16, and the StreamReader below
        ' reads those bytes back into the returned string.
        Dim xw As New XmlTextWriter(ms, System.Text.Encoding.Unicode)
        Dim sr As IO.StreamReader

        xmlDoc.LoadXml(tstrXML)

        xw.Formatting = Formatting.Indented

        ' WriteContentTo writes the document's child nodes through the indented writer. Formatting
        ' must be set before this call to take effect.
        xmlDoc.WriteContentTo(xw)

        xw.Flush()
        ' The writer leaves the stream positioned at its end, so it is rewound here; otherwise
        ' ReadToEnd would return an empty string.
        ms.Seek(0, IO.SeekOrigin.Begin)

        sr = New IO.StreamReader(ms)

        tstrXML = sr.ReadToEnd()


        Return tstrXML
    End Function

    ''' <summary>
    ''' Has the ValidationEventHandler signature, so it can be attached to schema validation, where
    ''' it writes each message to the console and does not stop validation.
    ''' </summary>
    Public Sub ValidationEvent(ByVal errorid As Object, ByVal args As ValidationEventArgs)
        Console.Write(vbTab & "Validation error: " & args.Message)
    End Sub

    Public Overridable Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet
        'prepare and execute DB call

        If StoredProcGetByID = "" Then
            Throw New Exception("This object does not support GetByID functionality")
        End If
        ' An empty string falls back to the object's own user, so passing "" and leaving the
        ' argument out act the same.
        If strRunAsUser = "" Then strRunAsUser = UserName

        Dim tobjDatabase As New Database(StoredProcGetByID, ConnectString, True)
        tobjDatabase.Add("@username", strRunAsUser)
        tobjDatabase.Add("@id", tintEntityID)
        If tblnCancelRecentlyUsed Then tobjDatabase.Add("@CancelRecentlyUsed", 1)
        Dim tobjDataSet As DataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        tobjDataSet.DataSetName = Me.TableAlias1 & "Object"
        RenameDataTables(tobjDataSet)
        Return tobjDataSet
    End Function

    ''' <summary>
    ''' Applies the twelve aliases to the result tables by position. A table keeps its default name
    ''' when its alias is empty, and aliases beyond the table count are ignored, so one result set
    ''' of three tables uses only TableAlias1 to TableAlias3.
    ''' </summary>
    Protected Sub RenameDataTables(ByRef tobjDataSet As DataSet)
        If tobjDataSet.Tables.Count >= 1 And TableAlias1 <> "" Then
            tobjDataSet.Tables(0).TableName = TableAlias1
        End If
        If tobjDataSet.Tables.Count >= 2 And TableAlias2 <> "" Then
            tobjDataSet.Tables(1).TableName = TableAlias2
        End If
        If tobjDataSet.Tables.Count >= 3 And TableAlias3 <> "" Then
            tobjDataSet.Tables(2).TableName = TableAlias3
        End If
        If tobjDataSet.Tables.Count >= 4 And TableAlias4 <> "" Then
            tobjDataSet.Tables(3).TableName = TableAlias4
        End If
        If tobjDataSet.Tables.Count >= 5 And TableAlias5 <> "" Then
            tobjDataSet.Tables(4).TableName = TableAlias5
        End If
        If tobjDataSet.Tables.Count >= 6 And TableAlias6 <> "" Then
            tobjDataSet.Tables(5).TableName = TableAlias6
        End If
        If tobjDataSet.Tables.Count >= 7 And TableAlias7 <> "" Then
            tobjDataSet.Tables(6).TableName = TableAlias7
        End If
        If tobjDataSet.Tables.Count >= 8 And TableAlias8 <> "" Then
            tobjDataSet.Tables(7).TableName = TableAlias8
        End If
        If tobjDataSet.Tables.Count >= 9 And TableAlias9 <> "" Then
            tobjDataSet.Tables(8).TableName = TableAlias9
        End If
        If tobjDataSet.Tables.Count >= 10 And TableAlias10 <> "" Then
            tobjDataSet.Tables(9).TableName = TableAlias10
        End If
        If tobjDataSet.Tables.Count >= 11 And TableAlias11 <> "" Then
            tobjDataSet.Tables(10).TableName = TableAlias11
        End If
        If tobjDataSet.Tables.Count >= 12 And TableAlias12 <> "" Then
            tobjDataSet.Tables(11).TableName = TableAlias12
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Grants permission unless the permission procedure throws. The scalar it returns is never
    ''' read, so only an error raised by the procedure counts as a refusal, and any other failure
    ''' such as a lost connection also returns False.
    ''' </summary>
    Public Overridable Function VerifyUserPermissions1(ByVal pAction As enuSystemAction) As Boolean
        
        Dim bln As Boolean = True
        Dim db As Database

        db = New Database("p_sup_get_user_object_permissions", Me.ConnectString, True)
        db.Add("@UserName", Me.UserName)
        db.Add("@object", Me.GetBusinessObjectName)
        db.Add("@action", pAction.ToString)
        Try
            db.Execute(Database.ResultType.Scalar, False, True)
        Catch ex As Exception
            bln = False
        End Try

        Return bln

    End Function


#Region " User Defined Fields "

    ''' <summary>
    ''' Sends a field name and value to a general procedure that reports where that value is used.
    ''' The returned DataSet is always named "Tables" and its tables keep their default names.
    ''' </summary>
    Public Overridable Function GetWhereUsed(ByVal pFieldName As String, ByVal pFieldID As Object) As DataSet
        Dim tobjDataSet As DataSet
        Dim tobjDatabase As Database

        tobjDatabase = New Database("p_obj_systemobject_getwhereused", ConnectString, True)

        tobjDatabase.Add("@username", Me.UserName)
        tobjDatabase.Add("@fieldname", pFieldName)
        tobjDatabase.Add("@ID", pFieldID)

        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        tobjDataSet.DataSetName = "Tables"

        Return tobjDataSet

    End Function

    ' Get user fields set-up data
    Public Overridable Function GetUserFields() As DataSet
        ' Returns the user-field setup as one row per slot, in the fixed order of 22 String, 8
        ' Float, 6 DateTime and 4 Bool columns, 40 rows in all. The database holds the setup as a
        ' single wide row, and this method unpivots it into that list. UpdateUserFields reverses
        ' the conversion.
        Dim tobjDataSet As New DataSet
        Dim tobjDataSet2 As New DataSet
        Dim lintCounter As Integer
        lintCounter = 1
        Dim tobjDatabase As Database

        ' retrieve data from database
        tobjDatabase = New Database("p_obj_userfield_get", ConnectString, True)
        tobjDatabase.Add("@UserName", Me.UserName)
        tobjDatabase.Add("@SystemObjectName", Me.TableAlias1)
        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        Dim tobjUserFieldInfo As New DataTable("UserFieldInfo")

        tobjUserFieldInfo.Columns.Add("Label", GetType(String))
        tobjUserFieldInfo.Columns.Add("Active", GetType(Boolean))
        tobjUserFieldInfo.Columns.Add("DataType", GetType(String))
        tobjUserFieldInfo.Columns.Add("ColumnName", GetType(String))
        tobjUserFieldInfo.Columns.Add("Mandatory", GetType(Boolean))

        Dim newrow As DataRow
        ' With no stored setup, every slot is returned inactive, with an empty label and not
        ' mandatory, so callers always receive all 40 rows.
        If tobjDataSet.Tables(0).Rows.Count = 0 Then

            For lintCounter = 1 To 22
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = ""
                newrow("Active") = False
                newrow("DataType") = "Text"
                newrow("ColumnName") = "String" & lintCounter
                newrow("Mandatory") = False
                tobjUserFieldInfo.Rows.Add(newrow)
            Next

            For lintCounter = 1 To 8
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = ""
                newrow("Active") = False
                newrow("DataType") = "Numeric"
                newrow("ColumnName") = "Float" & lintCounter
                newrow("Mandatory") = False
                tobjUserFieldInfo.Rows.Add(newrow)
            Next

            For lintCounter = 1 To 6
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = ""
                newrow("Active") = False
                newrow("DataType") = "Date"
                newrow("ColumnName") = "DateTime" & lintCounter
                newrow("Mandatory") = False
                tobjUserFieldInfo.Rows.Add(newrow)
            Next

            For lintCounter = 1 To 4
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = ""
                newrow("Active") = False
                newrow("DataType") = "Checkbox"
                newrow("ColumnName") = "Bool" & lintCounter
                newrow("Mandatory") = False
                tobjUserFieldInfo.Rows.Add(newrow)
            Next

            tobjDataSet2.Tables.Add(tobjUserFieldInfo)

            Return tobjDataSet2
        End If

        ' Only the first row is read. It must contain three columns per slot, for example
        ' "Float3Label", "Float3Active" and "Float3Mandatory", or the lookup below throws.
        Dim rowUserFieldInfo As DataRow = tobjDataSet.Tables(0).Rows(0)

        For lintCounter = 1 To 22
            newrow = tobjUserFieldInfo.NewRow
            newrow("Label") = rowUserFieldInfo("String" & lintCounter & "Label")
            newrow("Active") = rowUserFieldInfo("String" & lintCounter & "Active")
            newrow("DataType") = "Text"
            newrow("ColumnName") = "String" & lintCounter
            newrow("Mandatory") = rowUserFieldInfo("String" & lintCounter & "Mandatory")
            tobjUserFieldInfo.Rows.Add(newrow)
        Next

        For lintCounter = 1 To 8
            newrow = tobjUserFieldInfo.NewRow
            newrow("Label") = rowUserFieldInfo("Float" & lintCounter & "Label")
            newrow("Active") = rowUserFieldInfo("Float" & lintCounter & "Active")
            newrow("DataType") = "Numeric"
            newrow("ColumnName") = "Float" & lintCounter
            newrow("Mandatory") = rowUserFieldInfo("Float" & lintCounter & "Mandatory")
            tobjUserFieldInfo.Rows.Add(newrow)
        Next

        For lintCounter = 1 To 6
            newrow = tobjUserFieldInfo.NewRow
            newrow("Label") = rowUserFieldInfo("DateTime" & lintCounter & "Label")
            newrow("Active") = rowUserFieldInfo("DateTime" & lintCounter & "Active")
            newrow("DataType") = "Date"
            newrow("ColumnName") = "DateTime" & lintCounter
            newrow("Mandatory") = rowUserFieldInfo("DateTime" & lintCounter & "Mandatory")
            tobjUserFieldInfo.Rows.Add(newrow)
        Next

        For lintCounter = 1 To 4
            newrow = tobjUserFieldInfo.NewRow
            newrow("Label") = rowUserFieldInfo("Bool" & lintCounter & "Label")
            newrow("Active") = rowUserFieldInfo("Bool" & lintCounter & "Active")
            newrow("DataType") = "Checkbox"
            newrow("ColumnName") = "Bool" & lintCounter
            newrow("Mandatory") = rowUserFieldInfo("Bool" & lintCounter & "Mandatory")
            tobjUserFieldInfo.Rows.Add(newrow)
        Next

        tobjDataSet2.Tables.Add(tobjUserFieldInfo)

        Return tobjDataSet2
    End Function

    ' Get saved user fields set-up data and save in the database
    Public Overridable Sub UpdateUserFields(ByVal objDataSet As DataSet)
        ' Flattens the per-field rows from GetUserFields back into one wide row and sends it as
        ' XML. Each input row produces three columns named from its ColumnName; a row with
        ' ColumnName "Bool2" gives "Bool2Label", "Bool2Active" and "Bool2Mandatory".
        Dim tobjDataSet As New DataSet
        Dim lintCounter As Integer = 1
        Dim udpUserFieldInfo As New DataTable("UserFieldInfo")
        Dim objRow As DataRow
        Dim objNewRow As DataRow

        ' create the new column in table schema for user field information
        For Each objRow In objDataSet.Tables(0).Rows
            ' The columns are added untyped, as strings, so the Boolean Active and Mandatory
            ' values go into the XML as their text. Two input rows with the same ColumnName would
            ' add a duplicate column and throw.
            udpUserFieldInfo.Columns.Add(objRow("ColumnName").ToString & "Label")
            udpUserFieldInfo.Columns.Add(objRow("ColumnName").ToString & "Active")
            udpUserFieldInfo.Columns.Add(objRow("ColumnName").ToString & "Mandatory")
        Next objRow

        ' A single row is built for all fields, matching the one-row-per-object layout that
        ' GetUserFields reads.
        objNewRow = udpUserFieldInfo.NewRow

        ' populate the new row for table with data from saved user fields
        For Each objRow In objDataSet.Tables(0).Rows
            objNewRow(objRow("ColumnName").ToString & "Label") = objRow("Label")
            objNewRow(objRow("ColumnName").ToString & "Active") = objRow("Active")
            objNewRow(objRow("ColumnName").ToString & "Mandatory") = objRow("Mandatory")
        Next

        udpUserFieldInfo.Rows.Add(objNewRow)

        ' add the table to dataset for subsequent store proc call
        tobjDataSet.Tables.Add(udpUserFieldInfo)

        ' call the store proc to update the info into the database
        Dim fctnUserFieldInfo As Database
        fctnUserFieldInfo = New Database("p_obj_userfield_update", Me.ConnectString, True)
        fctnUserFieldInfo.Add("@UserName", Me.UserName)
        fctnUserFieldInfo.Add("@SystemObjectName", Me.TableAlias1)
        ' Only the wide table is sent; the caller's per-field DataSet is not changed.
        fctnUserFieldInfo.Add("@XML", tobjDataSet.GetXml)
        fctnUserFieldInfo.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ' Get user fields set-up data
    Public Overridable Function GetUserFieldBatchData() As DataSet
        ' Like GetUserFieldData, but the procedure is always called with @ID 0 and a batch-update
        ' procedure. The result lists only active slots, with their current value from that row,
        ' for use with BatchUpdateUserFieldData.
        Dim tobjDataSet As New DataSet
        Dim tstDataSet As New DataSet
        Dim lintCounter As Integer
        Dim tobjDatabase As Database

        ' retrieve data from database
        tobjDatabase = New Database("[p_obj_userfield_data_get_batchupdate]", Me.ConnectString, True)
        tobjDatabase.Add("@UserName", Me.UserName)
        tobjDatabase.Add("@SystemObjectName", Me.TableAlias1)
        ' A fixed 0 instead of a record ID.
        tobjDatabase.Add("@ID", 0)
        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        Dim tobjUserFieldInfo As New DataTable("UserFieldData")

        tobjUserFieldInfo.Columns.Add("Label", GetType(String))
        tobjUserFieldInfo.Columns.Add("Value", GetType(String))
        tobjUserFieldInfo.Columns.Add("ColumnName", GetType(String))
        tobjUserFieldInfo.Columns.Add("DataType", GetType(Integer))
        tobjUserFieldInfo.Columns.Add("Mandatory", GetType(Boolean))

        Dim newrow As DataRow
        ' An empty result returns the table with its columns but no rows, unlike GetUserFields,
        ' which returns defaults.
        If tobjDataSet.Tables(0).Rows.Count = 0 Then
            tstDataSet.Tables.Add(tobjUserFieldInfo)

            Return tstDataSet
        End If

        Dim rowUserFieldInfo As DataRow = tobjDataSet.Tables(0).Rows(0)
        lintCounter = 1

        For lintCounter = 1 To 22
            ' DBNull and False both count as inactive, so only slots switched on appear in the
            ' result.
            If Not Me.IsNullOrFalse(rowUserFieldInfo("String" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("String" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("String" & lintCounter)
                newrow("ColumnName") = "String" & lintCounter
                ' DataType is a numeric code here: 1 for String slots, 2 for Float, 3 for DateTime
                ' and 4 for Bool. GetUserFields uses text names for the same groups.
                newrow("DataType") = 1
                newrow("Mandatory") = rowUserFieldInfo("String" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 8
            If Not Me.IsNullOrFalse(rowUserFieldInfo("Float" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("Float" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("Float" & lintCounter)
                newrow("ColumnName") = "Float" & lintCounter
                newrow("DataType") = 2
                newrow("Mandatory") = rowUserFieldInfo("Float" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 6
            If Not Me.IsNullOrFalse(rowUserFieldInfo("DateTime" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("DateTime" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("DateTime" & lintCounter)
                newrow("ColumnName") = "DateTime" & lintCounter
                newrow("DataType") = 3
                newrow("Mandatory") = rowUserFieldInfo("DateTime" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 4
            If Not Me.IsNullOrFalse(rowUserFieldInfo("Bool" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("Bool" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("Bool" & lintCounter)
                newrow("ColumnName") = "Bool" & lintCounter
                newrow("DataType") = 4
                newrow("Mandatory") = rowUserFieldInfo("Bool" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        tstDataSet.Tables.Add(tobjUserFieldInfo)

        Return tstDataSet
    End Function
    'Get user fields data by ID
    Public Overridable Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
        ' Returns the active user fields for one record, with label, current value, slot name,
        ' type code and mandatory flag. Values of every type land in a String column, so numbers,
        ' dates and booleans come back as text.
        Dim tobjDataSet As New DataSet
        Dim tstDataSet As New DataSet
        Dim lintCounter As Integer
        Dim tobjDatabase As Database

        ' retrieve data from database
        tobjDatabase = New Database("p_obj_userfield_data_get", Me.ConnectString, True)
        tobjDatabase.Add("@UserName", Me.UserName)
        tobjDatabase.Add("@SystemObjectName", Me.TableAlias1)
        tobjDatabase.Add("@ID", pIntID)
        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        Dim tobjUserFieldInfo As New DataTable("UserFieldData")

        tobjUserFieldInfo.Columns.Add("Label", GetType(String))
        tobjUserFieldInfo.Columns.Add("Value", GetType(String))
        tobjUserFieldInfo.Columns.Add("ColumnName", GetType(String))
        tobjUserFieldInfo.Columns.Add("DataType", GetType(Integer))
        tobjUserFieldInfo.Columns.Add("Mandatory", GetType(Boolean))

        Dim newrow As DataRow
        If tobjDataSet.Tables(0).Rows.Count = 0 Then
            tstDataSet.Tables.Add(tobjUserFieldInfo)

            Return tstDataSet
        End If

        Dim rowUserFieldInfo As DataRow = tobjDataSet.Tables(0).Rows(0)
        lintCounter = 1

        For lintCounter = 1 To 22
            ' Same filter as the batch version: a slot with a DBNull or False Active flag is left
            ' out.
            If Not Me.IsNullOrFalse(rowUserFieldInfo("String" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("String" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("String" & lintCounter)
                newrow("ColumnName") = "String" & lintCounter
                newrow("DataType") = 1
                newrow("Mandatory") = rowUserFieldInfo("String" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 8
            If Not Me.IsNullOrFalse(rowUserFieldInfo("Float" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("Float" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("Float" & lintCounter)
                newrow("ColumnName") = "Float" & lintCounter
                newrow("DataType") = 2
                newrow("Mandatory") = rowUserFieldInfo("Float" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 6
            If Not Me.IsNullOrFalse(rowUserFieldInfo("DateTime" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("DateTime" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("DateTime" & lintCounter)
                newrow("ColumnName") = "DateTime" & lintCounter
                newrow("DataType") = 3
                newrow("Mandatory") = rowUserFieldInfo("DateTime" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        For lintCounter = 1 To 4
            If Not Me.IsNullOrFalse(rowUserFieldInfo("Bool" & lintCounter & "Active")) Then
                newrow = tobjUserFieldInfo.NewRow
                newrow("Label") = rowUserFieldInfo("Bool" & lintCounter & "Label")
                newrow("Value") = rowUserFieldInfo("Bool" & lintCounter)
                newrow("ColumnName") = "Bool" & lintCounter
                newrow("DataType") = 4
                newrow("Mandatory") = rowUserFieldInfo("Bool" & lintCounter & "Mandatory")
                tobjUserFieldInfo.Rows.Add(newrow)
            End If
        Next

        tstDataSet.Tables.Add(tobjUserFieldInfo)

        Return tstDataSet
    End Function
    ''' <summary>
    ''' Returns True for DBNull and for any value CBool reads as False. Otherwise execution reaches
    ''' End Function and Visual Basic returns the Boolean default, False. CBool throws for a value
    ''' it cannot convert, such as non-numeric text.
    ''' </summary>
    Private Function IsNullOrFalse(ByVal pVal As Object) As Boolean
        If IsDBNull(pVal) Then Return True
        ' An active slot with "1" or True continues past this check to the default False result.
        If Not CBool(pVal) Then Return True
    End Function
    ' Get saved user fields set-up data and save in the database
    Public Overridable Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
        ' Builds one wide row with all 40 slot columns for a single record, filled from the
        ' per-field rows that GetUserFieldData returns, and sends it as XML. Any slot with no
        ' matching input row is sent as DBNull, so it is cleared rather than left unchanged.
        Dim pIntCounter As Integer = 0
        ' Each array is declared one larger than its slot count, so slots can be indexed from 1.
        ' Index 0 is never used.
        Dim arrstrSet(23), arrFloatSet(9), dtmDateValuetype(7), btlBooleantype(5) As Object
        Dim udpUserFieldDataInfo As New DataTable("UserFieldData")
        Dim objRow As DataRow, objNewRow As DataRow
        Dim fctnUserFieldInfo As Database
        Dim tobjDataSet As New DataSet

        ' The column types decide what the row accepts: Float columns take Double and Bool columns
        ' take Boolean, so a value that cannot convert makes the assignment throw. DateTime
        ' columns are strings because the dates are pre-formatted below.
        For pIntCounter = 1 To 22
            udpUserFieldDataInfo.Columns.Add("String" & pIntCounter, GetType(String))
        Next

        For pIntCounter = 1 To 8
            udpUserFieldDataInfo.Columns.Add("Float" & pIntCounter, GetType(Double))

        Next

        For pIntCounter = 1 To 6
            udpUserFieldDataInfo.Columns.Add("DateTime" & pIntCounter, GetType(String))

        Next

        For pIntCounter = 1 To 4
            udpUserFieldDataInfo.Columns.Add("Bool" & pIntCounter, GetType(Boolean))

        Next

        ' For each slot, the rows are scanned until ColumnName matches. The Else resets to DBNull
        ' on every non-match, but Exit For on a match keeps the found value, so the result is the
        ' value from the first matching row, or DBNull if none matches.
        For pIntCounter = 1 To 22
            arrstrSet(pIntCounter) = DBNull.Value
            'Get value according to passed fields
            For Each objRow In objDataSet.Tables(0).Rows
                ' The comparison uses late binding on the object value, so a DBNull ColumnName
                ' would throw when compared.
                If objRow("ColumnName") = "String" & pIntCounter Then
                    'if value exist, then store in array value
                    arrstrSet(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    arrstrSet(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 8
            arrFloatSet(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows

                If objRow("ColumnName") = "Float" & pIntCounter Then
                    arrFloatSet(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    arrFloatSet(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 6

            dtmDateValuetype(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows

                If objRow("ColumnName") = "DateTime" & pIntCounter Then
                    If IsDBNull(objRow("Value")) Then
                        dtmDateValuetype(pIntCounter) = DBNull.Value
                    Else
                        ' Dates are turned into fixed text, so 5 March 2024 at 14:07:33 is sent as
                        ' "2024-03-05 14:07". Seconds are dropped, and the text does not depend on
                        ' the current culture.
                        dtmDateValuetype(pIntCounter) = Format(Convert.ToDateTime(objRow("Value")), "yyyy-MM-dd HH:mm")

                    End If
                    Exit For
                Else
                    dtmDateValuetype(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 4
            btlBooleantype(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows
                If objRow("ColumnName") = "Bool" & pIntCounter Then
                    btlBooleantype(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    btlBooleantype(pIntCounter) = DBNull.Value
                End If
            Next

        Next
        'Filling rows to data set
        objNewRow = udpUserFieldDataInfo.NewRow
        'adding rows to data set
        For pIntCounter = 1 To 22
            ' The arrays are copied into the row only after all lookups, so a conversion failure
            ' in one group stops the whole update before the database call.
            objNewRow("String" & pIntCounter) = arrstrSet(pIntCounter)
        Next
        For pIntCounter = 1 To 8
            objNewRow("Float" & pIntCounter) = arrFloatSet(pIntCounter)
        Next
        For pIntCounter = 1 To 6
            objNewRow("DateTime" & pIntCounter) = dtmDateValuetype(pIntCounter)
        Next

        For pIntCounter = 1 To 4
            objNewRow("Bool" & pIntCounter) = btlBooleantype(pIntCounter)
        Next

        udpUserFieldDataInfo.Rows.Add(objNewRow)

        ' add the table to dataset for subsequent store proc call
        tobjDataSet.Tables.Add(udpUserFieldDataInfo)

        ' call the store proc to update the info into the database
        fctnUserFieldInfo = New Database("p_obj_userfield_data_update", Me.ConnectString, True)
        fctnUserFieldInfo.Add("@UserName", Me.UserName)
        fctnUserFieldInfo.Add("@SystemObjectName", Me.TableAlias1)
        fctnUserFieldInfo.Add("@ID", tintEntityID)
        ' The record ID goes in its own parameter, so the XML holds only slot values and no key.
        fctnUserFieldInfo.Add("@XML", tobjDataSet.GetXml)
        ' Runs as a DataSet call even though the result is discarded.
        fctnUserFieldInfo.Execute(Database.ResultType.DataSet, False, True)


    End Sub

    'Batch Update for user fields
    Public Overridable Sub BatchUpdateUserFieldData(ByVal tdtUserField As DataSet, ByVal objDataSet As DataSet)
        ' Builds the same 40-slot row as UpdateUserFieldData, but sends it with the XML of
        ' tdtUserField as @BatchUpdateRows and no record ID, so which records change depends on
        ' the rows the caller supplies.
        Dim pIntCounter As Integer = 0
        Dim arrstrSet(23), arrFloatSet(9), dtmDateValuetype(7), btlBooleantype(5) As Object
        Dim udpUserFieldDataInfo As New DataTable("UserFieldData")
        Dim objRow As DataRow, objNewRow As DataRow
        Dim fctnUserFieldInfo As Database
        Dim tobjDataSet As New DataSet

        For pIntCounter = 1 To 22
            udpUserFieldDataInfo.Columns.Add("String" & pIntCounter, GetType(String))
        Next

        For pIntCounter = 1 To 8
            udpUserFieldDataInfo.Columns.Add("Float" & pIntCounter, GetType(Double))

        Next

        For pIntCounter = 1 To 6
            udpUserFieldDataInfo.Columns.Add("DateTime" & pIntCounter, GetType(String))

        Next

        For pIntCounter = 1 To 4
            udpUserFieldDataInfo.Columns.Add("Bool" & pIntCounter, GetType(Boolean))

        Next

        For pIntCounter = 1 To 22
            arrstrSet(pIntCounter) = DBNull.Value
            'Get value according to passed fields
            For Each objRow In objDataSet.Tables(0).Rows
                If objRow("ColumnName") = "String" & pIntCounter Then
                    'if value exist, then store in array value
                    arrstrSet(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    arrstrSet(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 8
            arrFloatSet(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows

                If objRow("ColumnName") = "Float" & pIntCounter Then
                    arrFloatSet(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    arrFloatSet(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 6

            dtmDateValuetype(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows

                If objRow("ColumnName") = "DateTime" & pIntCounter Then
                    If IsDBNull(objRow("Value")) Then
                        dtmDateValuetype(pIntCounter) = DBNull.Value
                    Else
                        dtmDateValuetype(pIntCounter) = Format(Convert.ToDateTime(objRow("Value")), "yyyy-MM-dd HH:mm")

                    End If
                    Exit For
                Else
                    dtmDateValuetype(pIntCounter) = DBNull.Value
                End If
            Next
        Next

        For pIntCounter = 1 To 4
            btlBooleantype(pIntCounter) = DBNull.Value
            For Each objRow In objDataSet.Tables(0).Rows
                If objRow("ColumnName") = "Bool" & pIntCounter Then
                    btlBooleantype(pIntCounter) = objRow("Value")
                    Exit For
                Else
                    btlBooleantype(pIntCounter) = DBNull.Value
                End If
            Next

        Next
        'Filling rows to data set
        objNewRow = udpUserFieldDataInfo.NewRow
        'adding rows to data set
        For pIntCounter = 1 To 22
            objNewRow("String" & pIntCounter) = arrstrSet(pIntCounter)
        Next
        For pIntCounter = 1 To 8
            objNewRow("Float" & pIntCounter) = arrFloatSet(pIntCounter)
        Next
        For pIntCounter = 1 To 6
            objNewRow("DateTime" & pIntCounter) = dtmDateValuetype(pIntCounter)
        Next

        For pIntCounter = 1 To 4
            objNewRow("Bool" & pIntCounter) = btlBooleantype(pIntCounter)
        Next

        udpUserFieldDataInfo.Rows.Add(objNewRow)

        ' add the table to dataset for subsequent store proc call
        tobjDataSet.Tables.Add(udpUserFieldDataInfo)
        ' call the store proc to update the info into the database
        fctnUserFieldInfo = New Database("p_obj_userfield_batch_data_update", Me.ConnectString, True)
        fctnUserFieldInfo.Add("@UserName", Me.UserName)
        fctnUserFieldInfo.Add("@SystemObjectName", Me.TableAlias1)
        ' The caller's DataSet is serialized as given, with no check of its tables or columns.
        fctnUserFieldInfo.Add("@BatchUpdateRows", tdtUserField.GetXml)
        fctnUserFieldInfo.Add("@XML", tobjDataSet.GetXml)
        fctnUserFieldInfo.Execute(Database.ResultType.DataSet, False, True)

    End Sub

#End Region


#Region " User Restriction methods "

    ''' <summary>
    ''' Returns the restriction data for one record. The procedure must return at least two tables:
    ''' the first is renamed "Restricted" and the second "Users", and fewer tables make the rename
    ''' throw.
    ''' </summary>
    Public Overridable Function GetUserRestrictionData(ByVal PIntID As Integer, Optional ByVal FacilityID As Integer = 0) As DataSet
        Dim tobjDataSet As New DataSet
        Dim tobjDatabase As Database

        ' retrieve data from database
        tobjDatabase = New Database("p_obj_userrestriction_data_get", Me.ConnectString, True)
        tobjDatabase.Add("@UserName", Me.UserName)
        tobjDatabase.Add("@SystemObjectName", Me.TableAlias1)
        tobjDatabase.Add("@ID", PIntID)
        ' A facility ID of 0 or less is treated as "none", so @FacilityID is left out.
        If FacilityID > 0 Then tobjDatabase.Add("@FacilityID", FacilityID)
        tobjDataSet = tobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        ' Callers reach these tables by name, so the order of the procedure's result sets matters.
        tobjDataSet.Tables(0).TableName = "Restricted"
        tobjDataSet.Tables(1).TableName = "Users"

        Return tobjDataSet
    End Function

    ''' <summary>
    ''' Sends the caller's DataSet as XML without reshaping it, so its table and column names must
    ''' match what the update procedure reads, typically the Restricted and Users tables returned by
    ''' GetUserRestrictionData.
    ''' </summary>
    Public Overridable Sub UpdateUserRestrictionData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
        ' call the store proc to update the info into the database
        Dim fctnUserFieldInfo As Database

        fctnUserFieldInfo = New Database("p_obj_userrestriction_data_update", Me.ConnectString, True)
        fctnUserFieldInfo.Add("@UserName", Me.UserName)
        fctnUserFieldInfo.Add("@SystemObjectName", Me.TableAlias1)
        fctnUserFieldInfo.Add("@ID", tintEntityID)
        fctnUserFieldInfo.Add("@XML", objDataSet.GetXml)
        fctnUserFieldInfo.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Removes the restriction data for one record, sending only the object name and record ID.
    ''' </summary>
    Public Overridable Sub DeleteUserRestrictionData(ByVal tintEntityID As Integer)
        Dim fctnUserFieldInfo As Database

        fctnUserFieldInfo = New Database("p_obj_userrestriction_data_delete", Me.ConnectString, True)
        fctnUserFieldInfo.Add("@UserName", Me.UserName)
        fctnUserFieldInfo.Add("@SystemObjectName", Me.TableAlias1)
        fctnUserFieldInfo.Add("@ID", tintEntityID)
        fctnUserFieldInfo.Execute(Database.ResultType.Scalar, False, True)

    End Sub

#End Region

End Class

End Namespace
