' Configures a business object for section types and their grade tables, passing its user name and
' connection string to every stored procedure call it makes. The constructor fills in the base
' class's table aliases and procedure names, and Import later reads these, so the object must be
' constructed before any other call. GetExtended and the two lookup queries each return a DataSet
' from a single procedure. BatchUpdate sends a whole DataSet as XML, together with a set of apply
' options, in one call. Import loads an XML file, sends its SectionRegion elements to the import
' procedure in batches, and writes rejected and duplicate batches to log files.
Imports System.IO
Imports System.Xml
Imports VelveTra.Base

Namespace Item

Public Class SectionType

    Inherits BaseBusinessObject

#Region "Constructors"

    ''' <summary>
    ''' Sets the names the base class uses: TableAlias1 also names the Import log files, and
    ''' StoredProcImport must be non-empty for Import to run.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        'Setup the alias of the table for update locking and other future functionality 
        Me.TableAlias1 = "SectionType"
        Me.TableAlias2 = "SectionType_Meta"
        Me.TableAlias3 = "SectionTypeGrade"
        Me.TableAlias4 = "SectionTypeGrade_Meta"
        Me.TableAliasSearch = "SectionType"

        Me.StoredProcInsert = "p_obj_sectiontype_insert"
        Me.StoredProcUpdate = "p_obj_sectiontype_update"
        Me.StoredProcDelete = "p_obj_sectiontype_delete"
        Me.StoredProcSearch = "p_obj_sectiontype_search"
        Me.StoredProcGetByID = "p_obj_sectiontype_getbyid"
        Me.StoredProcDeleteByID = "p_obj_sectiontype_deletebyid"
        Me.StoredProcExport = "p_obj_sectiontype_export"
        Me.StoredProcImport = "p_obj_sectiontype_import"

    End Sub

#End Region

#Region "Methods"

    Public Function GetExtended(ByVal tnItemID As Integer) As DataSet

        ' Uses a separate extended get-by-id procedure rather than StoredProcGetByID, and returns
        ' its result as a DataSet keyed on the current user and item id.
        Dim Db = New Support.Database("p_obj_sectiontype_getbyid_ex", Me.ConnectString, True)

        Db.Add("@username", Me.UserName)
        Db.Add("@id", tnItemID)

        Return Db.Execute(Support.Database.ResultType.DataSet, False, True)

    End Function

    ''' <summary>
    ''' Process multiple record changes
    ''' </summary>
    Public Sub BatchUpdate(ByVal tobjDataSet As DataSet, _
                            Optional ByVal tintSectionRollTypeID As Integer = 0, _
                            Optional ByVal tintWeightCalcTypeID As Integer = 0, _
                            Optional ByVal tintCostCodeID As Integer = 0, _
                            Optional ByVal tintPriceUnitID As Integer = 0, _
                            Optional ByVal tintApplyToItemsCostCode As Integer = 0, _
                            Optional ByVal tintApplyToItemsPriceUnit As Integer = 0, _
                            Optional ByVal tintIgnoreInNest As Integer = 0, _
                            Optional ByVal tintApplyToItemsIgnoreInNest As Boolean = False, _
                            Optional ByVal tblnCreateProductionWorkOrder As Boolean = False, _
                            Optional ByVal tblnApplyToCreateProductionWorkOrder As Boolean = False, _
                            Optional ByVal tblnBackFlush As Boolean = False, _
                            Optional ByVal ApplyToBackFlush As Boolean = False _
                            )

        Dim lDb As Support.Database
        lDb = New Support.Database("p_obj_sectiontype_batchupdate", Me.ConnectString, True)
        lDb.Add("@username", Me.UserName)
        ' The whole DataSet is serialized with GetXml, so every table and row in it reaches the
        ' procedure in one parameter; each omitted option is sent as 0 or False.
        lDb.Add("@XML", tobjDataSet.GetXml)
        lDb.Add("@SectionRollTypeID", tintSectionRollTypeID)
        lDb.Add("@WeightCalcTypeID", tintWeightCalcTypeID)
        lDb.Add("@CostCodeID", tintCostCodeID)
        lDb.Add("@PriceUnitID", tintPriceUnitID)
        lDb.Add("@ApplyToItemsCostCode", tintApplyToItemsCostCode)
        lDb.Add("@ApplyToItemsPriceUnit", tintApplyToItemsPriceUnit)
        lDb.Add("@IgnoreInNest", tintIgnoreInNest)
        lDb.Add("@ApplyToItemsIgnoreInNest", tintApplyToItemsIgnoreInNest)
        lDb.Add("@CreateProductionWorkOrder", tblnCreateProductionWorkOrder)
        lDb.Add("@ApplyToCreateProductionWorkOrder", tblnApplyToCreateProductionWorkOrder)
        lDb.Add("@BackFlush", tblnBackFlush)
        lDb.Add("@ApplyToBackFlush", ApplyToBackFlush)
        ' The call asks for a scalar result, but the value is neither read nor returned.
        lDb.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Get a DataSet of the linear weight calculation types including each
    ''' </summary>
    Public Function GetLinearWeightCalcWithEach() As DataSet

        ' Both weight-calculation lookups share the generic lookup procedure and differ only in
        ' the @name key they pass.
        Dim Db = New Support.Database("p_obj_lookup_search", Me.ConnectString, True)
        Db.Add("@username", Me.UserName)
        Db.Add("@name", "LINEARWEIGHTCALCTYPEWITHEACH")
        Return Db.Execute(Support.Database.ResultType.DataSet, False, True)
    End Function

    ''' <summary>
    ''' Get a DataSet of the non-linear weight calculation types including each
    ''' </summary>
    Public Function GetNonLinearWeightCalcWithEach() As DataSet

        Dim Db = New Support.Database("p_obj_lookup_search", Me.ConnectString, True)
        Db.Add("@username", Me.UserName)
        Db.Add("@name", "NONLINEARWEIGHTCALCTYPEWITHEACH")
        Return Db.Execute(Support.Database.ResultType.DataSet, False, True)
    End Function

    ''' <summary>
    ''' Import
    ''' </summary>
    ''' <param name="pXMLFileName">Import file path</param>
    Public Overrides Function Import(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
        Dim lblnResult As Boolean = False

        ' Import needs a procedure to send batches to, so an empty name stops it before the file
        ' is even opened.
        If Me.StoredProcImport = "" Then
            Throw New Exception("This object does not support Import functionality")
        End If

        Dim lintTotalExceptions As Integer
        Dim lintDuplicateCount As Integer

        Dim lobjDB As Support.Database

        Dim lparam_value As Object
        Dim lparam_name As String
        Dim lintParamCount As Integer
        Dim lxmlNode As XmlElement
        Dim lxmlTableNode As XmlNode
        Dim lxmlTableList As XmlNodeList
        Dim sw As StreamWriter

        Dim lxmlDoc As Xml.XmlDocument
        Dim rdr As Xml.XmlTextReader
        Try
            rdr = New Xml.XmlTextReader(pXMLFileName)
            ' Clearing the resolver keeps the document load from fetching external resources, such
            ' as DTDs, that the file references.
            rdr.XmlResolver = Nothing
            lxmlDoc = New Xml.XmlDocument()
            lxmlDoc.Load(rdr)
        Catch ex As Exception
            ' Any load failure, whether a missing file or malformed XML, is replaced by one
            ' generic message, so the original detail does not reach the caller.
            Throw New Exception("Invalid file format")
        Finally
            If rdr IsNot Nothing Then rdr.Close()
        End Try

        Dim lintCurrentRecord As Integer
        Dim lintTotalRecords As Integer

        lintTotalRecords = 0
        lintTotalExceptions = 0
        lintDuplicateCount = 0
        lintCurrentRecord = 0

        ' Makes sure the per-user log folder under local application data exists before any error
        ' or duplicate file is written into it.
        If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\") Then
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\")
        End If

        Dim dataPortLogPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Lorvivia-CDBDF0B5-120E-4D59-9EFD-C681F469ABD3\DataportLog\"

        ' Log file names include TableAlias1, so with the constructor's value they become
        ' Import_SectionType_Errors.xml and Import_SectionType_Duplicates.xml. A run overwrites a
        ' previous file only when it has something to write to it.
        Dim lstrFileName As String = dataPortLogPath + "Import_" + Me.TableAlias1 + "_Errors.xml"
        Dim lstrDuplicateFileName As String = dataPortLogPath + "Import_" + Me.TableAlias1 + "_Duplicates.xml"
        Dim lstrErrors As String = String.Empty
        Dim lstrDuplicates As String = String.Empty

        Try

            ' Every SectionRegion element at any depth counts as one record, whatever its parent
            ' is.
            lxmlTableList = lxmlDoc.SelectNodes("//SectionRegion")

            lintTotalRecords = lxmlTableList.Count

            ' Groups up to pBatchSize consecutive records into one string. With 5 records and a
            ' batch size of 2, the loop sends records 1-2, then 3-4, then 5, because the inner
            ' Exit For ends the last batch early.
            While lintCurrentRecord < lintTotalRecords
                Dim batchImportXML As String = String.Empty
                For lintRowCounter As Integer = 1 To pBatchSize
                    batchImportXML &= lxmlTableList(lintCurrentRecord).OuterXml
                    lintCurrentRecord += 1
                    If lintCurrentRecord = lintTotalRecords Then Exit For
                Next
                If batchImportXML <> String.Empty Then

                    lobjDB = New Support.Database(Me.StoredProcImport, Me.ConnectString, True)
                    lobjDB.Add("@UserName", Me.UserName)
                    ' Each batch is wrapped in an Import root so the procedure receives a single
                    ' well-formed XML fragment.
                    lobjDB.Add("@XML", "<Import>" + batchImportXML + "</Import>")
                    If tarrParameters IsNot Nothing Then
                        ' Extra parameters are named by position as @p1, @p2 and so on. DBNull
                        ' entries are skipped entirely, and a Nothing or zero-length entry has Len
                        ' of 0, so it is sent as '*'.
                        For lintParamCount = 0 To tarrParameters.Length - 1
                            '.. get parameter data
                            lparam_value = Nothing
                            lparam_name = "@p" & lintParamCount + 1
                            lparam_value = tarrParameters(lintParamCount)
                            '.. if the parameter has something in there
                            If Not IsDBNull(lparam_value) Then
                                '.. but the result is empty - then add a 'star'
                                If Len(lparam_value) = 0 Then lparam_value = "*"
                                lobjDB.Add(lparam_name, lparam_value)
                            End If
                        Next
                    End If

                    Dim ds As DataSet = lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

                    If Not ds Is Nothing Then
                        ' Reads the first column of the first row as a status code. Code 0 leaves
                        ' the batch unlogged, 2 logs it as duplicates, and 1 or 3 log it as
                        ' errors; any other code is ignored. Counts go up once per batch, not per
                        ' record, and the whole batch XML is logged.
                        Select Case CType(ds.Tables(0).Rows(0)(0), Integer)
                            Case 0
                            Case 1
                                lintTotalExceptions += 1
                                lstrErrors &= batchImportXML
                            Case 2
                                lintDuplicateCount += 1
                                lstrDuplicates &= batchImportXML
                            Case 3
                                lintTotalExceptions += 1
                                lstrErrors &= batchImportXML
                        End Select
                    End If

                    ds = Nothing

                End If
            End While

            ' Reached only if every batch was sent without an exception; the status codes above do
            ' not affect the return value.
            lblnResult = True

        Catch ex As Exception
            ' A failure mid-run is shown to the user and Import returns False; the code does not
            ' undo batches already sent.
            MsgBox(ex.Message)
        Finally

            lxmlNode = Nothing
            lxmlTableList = Nothing
            lxmlTableNode = Nothing

            ' Logs are written in Finally so that batches collected before a failure are still
            ' saved, each file wrapped in one root element to stay well-formed XML.
            If lstrErrors <> String.Empty Then
                sw = New StreamWriter(lstrFileName)
                sw.Write("<Errors>" & lstrErrors & "</Errors>")
                sw.Close()
            End If

            If lstrDuplicates <> String.Empty Then
                sw = New StreamWriter(lstrDuplicateFileName)
                sw.Write("<Duplicates>" & lstrDuplicates & "</Duplicates>")
                sw.Close()
            End If

            sw = Nothing

        End Try

        Return lblnResult

    End Function

#End Region

End Class

End Namespace
