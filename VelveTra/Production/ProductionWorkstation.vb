' Wraps production workstation records for the shared business-object base. The constructor stores
' table aliases and routine names on the base, and the overridden Insert and Update read those
' names to build their calls. Every method other than the constructor follows one pattern. It
' creates a Database for a single named routine, adds the user name first, adds its own
' parameters, then executes for either a scalar or a DataSet. Insert, Update and SaveAsNew all
' send the whole dataset as XML and also send the FeedbackScript value from its first row.
Imports VelveTra.Support

Namespace Production


    Public Class ProductionWorkStation
        Inherits VelveTra.Base.BaseBusinessObject

        ''' <summary>
        ''' Configures the base with the table names its datasets use and a routine name for each
        ''' operation. Export and import are set to empty strings.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "ProductionWorkStation"
            Me.TableAlias2 = "ProductionWorkStation_Meta"
            Me.TableAlias3 = "WorkstationProcess"
            Me.TableAlias4 = "WorkstationProcess_Meta"
            Me.TableAliasSearch = "ProductionWorkStation"

            Me.StoredProcInsert = "p_obj_ProductionWorkStation_insert"
            Me.StoredProcUpdate = "p_obj_ProductionWorkStation_update"
            Me.StoredProcDelete = "p_obj_ProductionWorkStation_delete"
            Me.StoredProcSearch = "p_obj_ProductionWorkStation_search"
            Me.StoredProcGetByID = "p_obj_ProductionWorkStation_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_ProductionWorkStation_deletebyid"

        End Sub

        ''' <summary>
        ''' The DataSet and its first table are renamed so that GetXml and callers see
        ''' ProductionWorkStationCapability. The result must therefore hold at least one table, or
        ''' Tables(0) throws.
        ''' </summary>
        Public Function Getrules(pWorkstationID As Integer) As DataSet
            Dim s As New Database("p_obj_productionworkstation_getrules", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@id", pWorkstationID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "ProductionWorkStationCapability"
            dsResults.Tables(0).TableName = "ProductionWorkStationCapability"
            Return dsResults
        End Function

        ''' <summary>
        ''' The parameter is typed Object, so GetXml and Tables are bound at run time. The dataset
        ''' needs a first table whose first row has a FeedbackScript column. The scalar returned by
        ''' Execute is discarded.
        ''' </summary>
        Public Overrides Sub Update(ByVal tobjDataSet As Object)

            If StoredProcUpdate = "" Then Exit Sub
            Dim s As New Database(StoredProcUpdate, ConnectString, True)
            s.Add("@UserName", UserName)
            s.Add("@XML", tobjDataSet.GetXml())
            s.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item(("FeedbackScript")))
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer

            ' With no insert routine configured, Exit Function returns the Integer default of 0
            ' without touching the database. Otherwise the scalar is converted to Integer on
            ' return.
            If StoredProcInsert = "" Then Exit Function
            Dim s As New Database(StoredProcInsert, ConnectString, True)
            s.Add("@UserName", UserName)
            s.Add("@XML", tobjDataSet.GetXml())
            s.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item(("FeedbackScript")))
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function

        Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer
            Dim s As New Database("p_obj_productionworkstation_save_as_new", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@XML", pobjDataSet.GetXml())
            s.Add("@Script", pobjDataSet.Tables(0).Rows(0).Item(("FeedbackScript")))
            Return s.Execute(Database.ResultType.Scalar, False, True)
        End Function

        Public Function GetNestingMachineName(pworkstationID As Integer) As String
            Dim s As New Database("p_obj_productionworkstation_getnestingmachine", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@id", pworkstationID)
            Dim ds As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            Dim TempName = ""
            ' Each AndAlso test guards the next. No table, no rows or a DBNull name all leave
            ' TempName empty rather than throwing.
            If Not ds.Tables.Count = 0 AndAlso Not ds.Tables(0).Rows.Count = 0 AndAlso Not IsDBNull(ds.Tables(0).Rows(0).Item(("NestingMachineName"))) Then TempName = ds.Tables(0).Rows(0).Item(("NestingMachineName"))
            Return TempName
        End Function

        Public Function ParseFeedbackItems(ByVal WorkstationID As Integer, ByVal FeedbackXML As DataSet) As Boolean
            Dim s As New Database("p_obj_production_workstation_feedback_parse", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@ProductionWorkstationID", WorkstationID)
            s.Add("@xml", FeedbackXML.GetXml)
            ' The scalar is converted to Boolean on return. FeedbackItems below does the same with
            ' identical parameters against a different routine.
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function

        Public Function FeedbackItems(ByVal WorkstationID As Integer, ByVal FeedbackXML As DataSet) As Boolean
            Dim s As New Database("p_obj_production_workstation_feedback", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@ProductionWorkstationID", WorkstationID)
            s.Add("@xml", FeedbackXML.GetXml)
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function
    End Class

End Namespace
