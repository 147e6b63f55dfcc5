' Configures a business object that exports and imports a section library made of regions, section
' types and grades, and that reads and saves all section data for one region. Export asks for
' every section type, fetches each one's library XML separately, and merges them into one document
' by placing each section type under the region with the matching RID. Import sends the whole
' loaded file to the import procedure in one call. The two wizard methods pass a region id or an
' updated-data string straight to their procedures.
Imports System.xml


Imports System.IO
Imports VelveTra.Base

Namespace Item

Public Class SectionWizard

    Inherits BaseBusinessObject

#Region "Constructors"

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        'Setup the alias of the table for update locking and other future functionality 
        Me.TableAlias1 = "Region"

        Me.TableAlias2 = "SectionType"
        Me.TableAlias3 = "Grade"

        Me.TableAliasSearch = ""

        ' Only the export and import procedure names are set; the other procedure names are left
        ' empty.
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = ""

        Me.StoredProcExport = "p_obj_sectionlibrary_export"
        Me.StoredProcImport = "p_obj_sectionlibrary_import"

    End Sub

#End Region

    Public Overrides Function Export(Optional ByVal pstrID As String = "") As String

        Dim lds As New DataSet
        Dim lDoc As New XmlDocument
        Dim lnewDoc As New XmlDocument
        Dim lxmlElement As XmlNode
        Dim lxmlNode As XmlNode
        Dim lstrSectionTypeRegionID As String = String.Empty
        Dim Db As Support.Database
        Dim lstrSectionTypeElement As String = ""

        Db = New Support.Database("p_obj_sectiontype_search", Me.ConnectString, True)
        Db.Add("@username", Me.UserName)
        lds = Db.Execute(Support.Database.ResultType.DataSet, False, True)

        For Each lrwSectionRow As DataRow In lds.Tables(0).Rows

            Db = New Support.Database(Me.StoredProcExport, Me.ConnectString, True)
            Db.Add("@username", Me.UserName)
            Db.Add("@SectionTypeID", lrwSectionRow("SectionTypeID"))

            lstrSectionTypeElement = Db.Execute(Support.Database.ResultType.Xml, False, True)

            lnewDoc = New XmlDocument
            lnewDoc.LoadXml(lstrSectionTypeElement)

            ' The region id is read from the parent of the first SectionType, so each export
            ' result is expected to describe one section type under one region.
            lstrSectionTypeRegionID = lnewDoc.SelectSingleNode("/root/SectionLibrary/Region/SectionType").ParentNode.Attributes("RID").Value

            ' The first export result becomes the base document. Each later result contributes
            ' only its first SectionType, inserted after the last SectionType of the region with
            ' the matching RID; if types 1 and 2 both lie in region A, type 2 lands right after
            ' type 1 inside A.
            If lDoc.ChildNodes.Count = 0 Then

                lDoc.LoadXml(lstrSectionTypeElement)

            Else

                lxmlElement = lDoc.ImportNode(lnewDoc.SelectSingleNode("/root/SectionLibrary/Region/SectionType"), True)

                lxmlNode = lDoc.SelectSingleNode("/root/SectionLibrary/Region[@RID=""" & lstrSectionTypeRegionID & """]")

                lxmlNode.InsertAfter(lxmlElement, lxmlNode.SelectSingleNode("SectionType[last()]"))

            End If

        Next

        Dim stream As MemoryStream = New MemoryStream
        Dim writer As XmlTextWriter = New XmlTextWriter(stream, System.Text.Encoding.Unicode)
        writer.Formatting = Formatting.Indented
        lDoc.WriteContentTo(writer)
        writer.Flush()

        ' The stream is rewound before reading so that ReadToEnd returns everything the writer
        ' flushed.
        stream.Seek(0, SeekOrigin.Begin)
        Dim sr As StreamReader = New StreamReader(stream)

        lstrSectionTypeElement = sr.ReadToEnd

        Return lstrSectionTypeElement

    End Function

    Public Overrides Function Import(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
        Dim lrdrXml As New XmlTextReader(pXMLFileName)
        lrdrXml.XmlResolver = Nothing
        Dim ldocXml As New XmlDocument
        Try
            ldocXml.Load(lrdrXml)
        Finally
            lrdrXml.Close()
        End Try

        Dim Db As Support.Database
        Dim DS As DataSet

        Db = New Support.Database(Me.StoredProcImport, Me.ConnectString, True)
        Db.Add("@UserName", Me.UserName)
        Db.Add("@XML", ldocXml.InnerXml)
        DS = Db.Execute(Support.Database.ResultType.DataSet, False, True)

        ' The first column of the first returned row is converted to Boolean and becomes the
        ' result, so success depends entirely on the status value the procedure returns.
        Return CType(DS.Tables(0).Rows(0)(0), Boolean)

    End Function


    Public Function GetAllSectionData(ByVal regionID As Integer) As DataSet

        Dim Db = New Support.Database("p_obj_sectionwizard_get_all_data", Me.ConnectString, True)

        Db.Add("@UserName", Me.UserName)
        Db.Add("@RegionID", regionID)
        Dim tableSet As DataSet = Db.Execute(Support.Database.ResultType.DataSet, False, True)
        ' Tables are renamed only when more than three come back; with four or more, the first
        ' four get fixed names, and otherwise the default names stay.
        If tableSet.Tables.Count > 3 Then
            tableSet.Tables(0).TableName = "SectionType"
            tableSet.Tables(1).TableName = "SectionTypeGrade"
            tableSet.Tables(2).TableName = "Section"
            tableSet.Tables(3).TableName = "SectionGrade"
        End If

        Return tableSet
    End Function

    Public Function UpdateAllSectionData(ByVal updatedData As String, ByVal applyMaskToNewData As Boolean, ByVal removeEmptyParents As Boolean) As DataSet
        Dim Db = New Support.Database("p_obj_sectionwizard_process", Me.ConnectString, True)

        Db.Add("@UserName", Me.UserName)
        Db.Add("@UpdatedData", updatedData)
        Db.Add("@ApplyMaskToNewData", applyMaskToNewData)
        Db.Add("@RemoveEmptyParents", removeEmptyParents)
        Return Db.Execute(Support.Database.ResultType.DataSet, False, True)
    End Function

End Class

End Namespace
