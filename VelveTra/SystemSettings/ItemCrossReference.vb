' Splits an item cross-reference XML file into sections and sends each one to the import stored
' procedure, after the constructor has set the table aliases and procedure names held by the base
' class. Import loads the whole file, then selects every sectionType under
' ItemCrossReference/region. For each section that passes the SectionTypesToBeImported filter, it
' builds a small wrapper document holding only that section and its ancestors. Each wrapper makes
' its own call, so five selected sections mean five calls.
Imports System.Xml

Namespace SystemSettings
    Public Class ItemCrossReference
        Inherits Base.BaseBusinessObject
        Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)
            TableAlias1 = "ItemCrossReference"
            TableAlias2 = "ItemCrossReference_Meta"
            TableAliasSearch = "ItemCrossReference"
            StoredProcInsert = "p_obj_itemcrossreference_insert"
            StoredProcUpdate = "p_obj_itemcrossreference_update"
            StoredProcDelete = "p_obj_itemcrossreference_delete"
            StoredProcSearch = "p_obj_itemcrossreference_search"
            StoredProcGetByID = "p_obj_itemcrossreference_getbyid"
            StoredProcExport = "p_obj_itemcrossreference_export"
            StoredProcImport = "p_obj_itemcrossreference_import"
        End Sub

        ''' <summary>
        ''' Filter for Import, checked against each sectionType's sectionTypeName attribute. An
        ''' empty list imports every section, and matching is case-sensitive.
        ''' </summary>
        Private mSectionTypesToBeImported As New List(Of String)
        Public Property SectionTypesToBeImported As List(Of String)
            Get
                Return mSectionTypesToBeImported
            End Get
            Set(ByVal value As List(Of String))
                mSectionTypesToBeImported = value
            End Set
        End Property

        Public Overrides Function Import(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
            Dim lblnReturnValue As Boolean
            Dim lblnError As Boolean = False
            Dim XMLDoc As XmlDocument
            Dim reader As XmlTextReader = Nothing
            Dim xmlString As String
            Dim lintNodeCounter As Integer = 0
            Dim lintLen As Integer = 0
            Dim TempDoc As XmlElement
            Dim TempNode As XmlNode
            Dim TempNodeList As XmlNodeList
            Dim dbData As DataSet

            If Me.StoredProcImport = "" Then Throw New Exception("This object does not support Import functionality")

            Try
                reader = New XmlTextReader(pXMLFileName)
                ' Clearing the resolver stops the reader from fetching any external DTD or entity
                ' that the file refers to.
                reader.XmlResolver = Nothing
                XMLDoc = New XmlDocument()
                XMLDoc.Load(reader)

            Catch ex As Exception
                ' Any load failure, whether a missing file or malformed XML, surfaces as this one
                ' message, and the original exception is not passed on.
                Throw New Exception("Invalid file format")
            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try

            Try
                TempNodeList = XMLDoc.SelectNodes("//ItemCrossReference/region/sectionType")
                lintLen = TempNodeList.Count

                Do While lintNodeCounter < lintLen

                    ' OrElse short-circuits, so with an empty filter the attribute is never read.
                    ' With a non-empty filter, a sectionType without sectionTypeName throws and
                    ' ends the loop through the Catch below.
                    If (mSectionTypesToBeImported.Count = 0) OrElse (mSectionTypesToBeImported.Count > 0 AndAlso mSectionTypesToBeImported.Contains(TempNodeList.Item(lintNodeCounter).Attributes.Item("sectionTypeName").Value)) Then

                        ' Shallow clones carry only an element's name and attributes. Cloning the
                        ' document's first node, its first child and the section's parent rebuilds
                        ' just the outer path, so the procedure gets one section nested as in the
                        ' file.
                        TempNode = XMLDoc.ChildNodes(0).CloneNode(False)

                        TempNode.AppendChild(XMLDoc.ChildNodes(0).ChildNodes(0).CloneNode(False))

                        TempNode.ChildNodes(0).AppendChild(TempNodeList.Item(lintNodeCounter).ParentNode.CloneNode(False))

                        ' AppendChild moves the real sectionType node and its whole subtree out of
                        ' XMLDoc into the wrapper, because a node can have only one parent.
                        TempNode.ChildNodes(0).ChildNodes(0).AppendChild(TempNodeList.Item(lintNodeCounter))

                        xmlString = TempNode.OuterXml

                        If xmlString <> String.Empty Then

                            ' pass data to SP
                            ' parameters: UserName, XML
                            Dim db As New Support.Database(Me.StoredProcImport, Me.ConnectString, True)
                            db.Add("@UserName", Me.UserName)
                            db.Add("@XML", "<Import>" + xmlString + "</Import>")

                            ' Extra parameters are named by position. DBNull entries are skipped
                            ' without renumbering, and zero-length values, including Nothing,
                            ' become the wildcard. So {5, DBNull.Value, ""} gives @p1 = 5 and @p3
                            ' = "*".
                            If Not tarrParameters Is Nothing Then
                                For lintCount1 As Integer = 0 To tarrParameters.Length - 1
                                    Dim paramValue As Object = Nothing
                                    Dim paramName As String = "@p" & lintCount1 + 1
                                    paramValue = tarrParameters(lintCount1)

                                    If Not IsDBNull(paramValue) Then
                                        If Len(paramValue) = 0 Then paramValue = "*" ' wildcard indicator
                                        db.Add(paramName, paramValue)
                                    End If
                                Next
                            End If

                            ' Each selected section is a separate procedure call, and the returned
                            ' data is not kept.
                            dbData = db.Execute(Support.Database.ResultType.DataSet, False, True)
                            dbData = Nothing

                        End If

                    End If
                    lintNodeCounter += 1
                Loop
                lblnReturnValue = True


            Catch ex As Exception
                ' Any failure in the loop is shown in a message box, and the method returns False.
                ' Sections sent before the failure have already been executed.
                MsgBox(ex.Message)

            Finally
                TempDoc = Nothing
                TempNodeList = Nothing
                TempNode = Nothing

            End Try
            Return lblnReturnValue

        End Function
    End Class
End Namespace
