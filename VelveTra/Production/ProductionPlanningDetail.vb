' Wraps the stored procedures behind detailed production planning for a facility and a date range.
' The reading methods fetch unplanned work, work orders with alternate work stations, and work
' order priorities. The writing methods send cancellations, process reallocations and saved
' priorities. Selections and edits reach the database as XML from DataSet.GetXml, so the table and
' column names in the caller's DataSet form the contract with each procedure. Every call passes
' the current user name first, and the reading methods rename the returned tables so later XML and
' bindings see fixed names.
Namespace Production

    Public Class ProductionPlanningDetail
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "DetailedPlanning"

        End Sub


        Public Function GetUnplannedItems(ByVal FacilityID As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal PlannedData As DataSet) As DataSet
            Dim ldb As New Support.Database("p_obj_production_detailedplanning_unplanned", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@FacilityID", FacilityID)
            ldb.Add("@FromDate", FromDate)
            ldb.Add("@ToDate", ToDate)
            ldb.Add("@xml", PlannedData.GetXml())
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.DataSetName = "UnplannedWork"
            lds.Tables(0).TableName = "UnplannedWork"
            Return lds
        End Function

        ''' <summary>
        ''' The procedure must return at least two result sets, and they are named by position: the
        ''' first becomes WorkOrders and the second AlternateWorkStations. If the procedure returned
        ''' them in the other order, the names would be swapped. The three Boolean flags are passed
        ''' through unchanged.
        ''' </summary>
        Public Function GetWorkOrders(ByVal SelectData As DataSet, ByVal StartDate As Date, ByVal EndDate As Date, ByVal ExcludeStarted As Boolean, ByVal IncludeClosed As Boolean, ByVal ExcludeNonWorkStation As Boolean) As DataSet
            Dim ldb As New Support.Database("p_obj_production_detailedplanning_workorders", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@PlanningDetail", SelectData.GetXml)
            ldb.Add("@StartDate", StartDate)
            ldb.Add("@EndDate", EndDate)
            ldb.Add("@ExcludeStarted", ExcludeStarted)
            ldb.Add("@IncludeClosed", IncludeClosed)
            ldb.Add("@ExcludeNonWorkStation", ExcludeNonWorkStation)
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.DataSetName = "WorkOrders"
            lds.Tables(0).TableName = "WorkOrders"
            lds.Tables(1).TableName = "AlternateWorkStations"
            Return lds
        End Function

        ''' <summary>
        ''' Cancels one work order for one lot, and the scalar result is discarded.
        ''' </summary>
        Public Sub CancelWorkOrder(ByVal ProductionWorkOrderID As Integer, ByVal LotID As Integer)
            Dim ldb As New Support.Database("p_obj_production_planning_detail_cancel_workorder", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@ProductionWorkOrderID", ProductionWorkOrderID)
            ldb.Add("@LotID", LotID)
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' Sends both the new and the old work station along with the old item location. The
        ''' procedure therefore receives the source and the target of the move in one call, with the
        ''' two timings as Double values.
        ''' </summary>
        Public Sub ReallocateProcess(ByVal LotID As Integer, _
        ByVal WorkOrderTypeID As Integer, _
        ByVal ProductionWorkOrderID As Integer, _
        ByVal ProductionProcessID As Integer, _
        ByVal ProductionWorkStationID As Integer, _
        ByVal OldProductionWorkStationID As Integer, _
        ByVal OldItemLocationID As Integer, _
        ByVal FixedMinutes As Double, _
        ByVal PerUnitMinutes As Double)

            Dim ldb As New Support.Database("p_obj_production_detailedplanning_update_process", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@LotID", LotID)
            ldb.Add("@WorkOrderTypeID", WorkOrderTypeID)
            ldb.Add("@ProductionWorkOrderID", ProductionWorkOrderID)
            ldb.Add("@ProductionProcessID", ProductionProcessID)
            ldb.Add("@ProductionWorkStationID", ProductionWorkStationID)
            ldb.Add("@OldProductionWorkStationID", OldProductionWorkStationID)
            ldb.Add("@OldItemLocationID", OldItemLocationID)
            ldb.Add("@FixedMinutes", FixedMinutes)
            ldb.Add("@PerUnitMinutes", PerUnitMinutes)
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub

        Public Function GetWorkOrdersPriority(ByVal SelectData As DataSet, ByVal StartDate As Date, ByVal EndDate As Date) As DataSet
            Dim ldb As New Support.Database("p_obj_production_detailedplanning_workorderpriority", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@PlanningDetail", SelectData.GetXml)
            ldb.Add("@StartDate", StartDate)
            ldb.Add("@EndDate", EndDate)
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.DataSetName = "WorkOrders"
            lds.Tables(0).TableName = "WorkOrders"
            Return lds
        End Function

        ''' <summary>
        ''' Sends the edited priorities as XML together with StartDate. The scalar result is held in
        ''' a local and not returned to the caller.
        ''' </summary>
        Public Sub SaveWorkOrdersPriority(ByVal PriorityData As DataSet, ByVal StartDate As Date)
            Dim ldb As New Support.Database("p_obj_production_detailedplanning_workorderpriority_update", Me.ConnectString, True)
            ldb.Add("@UserName", Me.UserName)
            ldb.Add("@PriorityData", PriorityData.GetXml)
            ldb.Add("@StartDate", StartDate)
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub


    End Class

End Namespace
