' Wraps the production-control stored procedures that list, move and batch work-order processes
' and that fetch CAM, DXF, DSTV-plus and nesting data. Each method opens a Support.Database call
' with the current user name and serializes any input DataSet with GetXml. It then executes the
' call and names or links the returned tables so callers can address them by name. The offcut flow
' takes two calls: GetProcessesToMoveWithOffcuts turns a process selection into allocation and
' item-listing tables joined by the ItemSource relation, and MoveProcessesWithOffcuts takes that
' dataset back, flattens it and submits the move. Calls share no state beyond the user name and
' connect string held by the base object.
Namespace Production
	
	Public Class ProductionControl
		Inherits Base.BaseBusinessObject

#Region " Constructors "

		''' <summary>
		''' Only the search and get-by-ID procedure names are set here, and the insert, update and
		''' delete names are left empty. The writes in this class go through their own procedures
		''' instead.
		''' </summary>
		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)

			TableAlias1 = "ProductionControl"
			TableAlias2 = ""
			TableAlias3 = ""
			TableAlias4 = ""
			TableAlias5 = ""
			TableAlias6 = ""
			TableAliasSearch = ""

			StoredProcInsert = ""
			StoredProcUpdate = ""
			StoredProcDelete = ""
			StoredProcSearch = "p_obj_production_control_move_history_search"
			StoredProcGetByID = "p_obj_production_control_getbyid"

		End Sub

#End Region


		''' <summary>
		''' Every filter is sent to the procedure whether or not the caller set it: ID filters
		''' default to -1 and Status defaults to 1, and the procedure decides how to read those
		''' values. The procedure must return at least three result sets, because Tables(2) is
		''' renamed unconditionally.
		''' </summary>
		Public Function GetProcesses(Optional ByVal FilterBy As Integer = 0, Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, Optional ByVal WorkOrderID As Integer = -1, Optional ByVal ItemID As Integer = -1, Optional ByVal Status As Integer = 1, Optional ByVal ProductionStageID As Integer = -1, Optional ByVal ProductionProcessID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1, Optional ByVal ItemLocationID As Integer = -1, Optional ByVal DiplayClosedWorkOrders As Boolean = False, Optional ByVal DiplayAllProcesses As Boolean = False, Optional ByVal DisplayAllStagesAndProcesses As Boolean = False) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_getprocesses", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@FilterBy", FilterBy)
			objDB.Add("@WorkOrderTypeID", WorkOrderTypeID)
			objDB.Add("@ContractID", ContractID)
			objDB.Add("@PhaseID", PhaseID)
			objDB.Add("@LotID", LotID)
			objDB.Add("@MarkID", MarkID)
			objDB.Add("@ContractItemID", ContractItemID)
			objDB.Add("@WorkOrderID", WorkOrderID)
			objDB.Add("@ItemID", ItemID)
			objDB.Add("@Status", Status)
			objDB.Add("@ProductionStageID", ProductionStageID)
			objDB.Add("@ProductionProcessID", ProductionProcessID)
			objDB.Add("@ProductionWorkStationID", ProductionWorkStationID)
			objDB.Add("@ItemLocationID ", ItemLocationID)
			' CInt(True) is -1 in Visual Basic, so Math.Abs maps True to 1 and False to 0, which
			' gives the procedure a 0/1 flag. Every display flag in this class is converted the
			' same way.
			objDB.Add("@DiplayClosedWorkOrders ", Math.Abs(CInt(DiplayClosedWorkOrders)))
			objDB.Add("@DiplayAllProcesses ", Math.Abs(CInt(DiplayAllProcesses)))
			objDB.Add("@DisplayAllStagesAndProcess", Math.Abs(CInt(DisplayAllStagesAndProcesses)))

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
			' Tables are named by position, so the order of the procedure's result sets decides
			' which data ends up under each name.
			dsReturn.Tables(0).TableName = "ProductionControlProcess"
			dsReturn.Tables(1).TableName = "ProductionControlStages"
			dsReturn.Tables(2).TableName = "ProcessTotals"
			Return dsReturn
		End Function


		''' <summary>
		''' Variant of GetProcesses that drops FilterBy, WorkOrderID and Status and adds
		''' DisplayInstances, a row cap (MaximumRows, default 1000) and LocationFacility. The three
		''' returned tables get the same names, so callers can treat both results alike.
		''' </summary>
		Public Function GetProcesses1(Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, Optional ByVal ItemID As Integer = -1, Optional ByVal ProductionStageID As Integer = -1, Optional ByVal ProductionProcessID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1, Optional ByVal ItemLocationID As Integer = -1, Optional ByVal DiplayClosedWorkOrders As Boolean = False, Optional ByVal DiplayAllProcesses As Boolean = False, Optional ByVal DisplayAllStagesAndProcesses As Boolean = False, Optional ByVal DisplayInstances As Boolean = False, Optional ByVal MaximumRows As Integer = 1000, Optional ByVal LocationFacility As Integer = -1) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_getprocesses1", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@WorkOrderTypeID", WorkOrderTypeID)
			objDB.Add("@ContractID", ContractID)
			objDB.Add("@PhaseID", PhaseID)
			objDB.Add("@LotID", LotID)
			objDB.Add("@MarkID", MarkID)
			objDB.Add("@ContractItemID", ContractItemID)
			objDB.Add("@ItemID", ItemID)
			objDB.Add("@ProductionStageID", ProductionStageID)
			objDB.Add("@ProductionProcessID", ProductionProcessID)
			objDB.Add("@ProductionWorkStationID", ProductionWorkStationID)
			objDB.Add("@ItemLocationID", ItemLocationID)
			objDB.Add("@DiplayClosedWorkOrders ", Math.Abs(CInt(DiplayClosedWorkOrders)))
			objDB.Add("@DiplayAllProcesses", Math.Abs(CInt(DiplayAllProcesses)))
			objDB.Add("@DisplayAllStagesAndProcess", Math.Abs(CInt(DisplayAllStagesAndProcesses)))
			objDB.Add("@DisplayInstances", Math.Abs(CInt(DisplayInstances)))
			objDB.Add("@MaximumRows", MaximumRows)
			objDB.Add("@LocationFacility", LocationFacility)

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
			dsReturn.Tables(0).TableName = "ProductionControlProcess"
			dsReturn.Tables(1).TableName = "ProductionControlStages"
			dsReturn.Tables(2).TableName = "ProcessTotals"
			Return dsReturn
		End Function


		''' <summary>
		''' Serializes the caller's selection and asks the procedure which records a move in the
		''' given direction would touch, with the direction sent as MoveForwards 1 or 0. Six result
		''' sets are expected and are named by position, from the process rows through to the
		''' process sequence.
		''' </summary>
		Public Function GetProcessesToMove(ByVal objDS As DataSet, Optional ByVal blnMoveForward As Boolean = True) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_getprocesses_tomove", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@XML", objDS.GetXml)
			If (blnMoveForward) Then
				objDB.Add("@MoveForwards", 1)
			Else
				objDB.Add("@MoveForwards", 0)
			End If

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
			dsReturn.Tables(0).TableName = "ProductionControlProcess"
			dsReturn.Tables(1).TableName = "ItemLocation"
			dsReturn.Tables(2).TableName = "ItemInventoryTransaction"
			dsReturn.Tables(3).TableName = "ProductionWorkStation"
			dsReturn.Tables(4).TableName = "ProductionWorkOrderProcesses"
			dsReturn.Tables(5).TableName = "ProductionProcessSequence"

			Return dsReturn
		End Function


		''' <summary>
		''' Performs the move for the rows in objDS. Direction and completion go as 1/0 flags,
		''' together with the move source (default 1), the employee (default 0) and the
		''' DeleteHistory Boolean as given.
		''' </summary>
		Public Function ProcessesMove(ByVal objDS As DataSet, Optional ByVal blnMoveForward As Boolean = True, Optional ByVal blnComplete As Boolean = False, Optional ByVal MoveSource As Integer = 1, Optional ByVal EmployeeID As Integer = 0, Optional ByVal MovedOn As String = "", Optional ByVal DeleteHistory As Boolean = False) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_processes_move", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@XML", objDS.GetXml)

			If (blnMoveForward) Then
				objDB.Add("@MoveForwards", 1)
			Else
				objDB.Add("@MoveForwards", 0)
			End If

			If (blnComplete) Then
				objDB.Add("@Complete", 1)
			Else
				objDB.Add("@Complete", 0)
			End If
			objDB.Add("@MoveSource", MoveSource)
			objDB.Add("@EmployeeID", EmployeeID)

			' MovedOn is added only when non-empty, so no @MovedOn parameter is present in the
			' call when no date is given.
			If MovedOn <> "" Then objDB.Add("@MovedOn", MovedOn)

			objDB.Add("@DeleteHistory", DeleteHistory)


			' Returns the WorkOrderProcessFromStages ID,  ProductionControlProcessID, ProductionWorkOrderID
			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

		End Function


		''' <summary>
		''' For one work-order process ID, returns the processes that a forward or backward move
		''' would involve, under the procedure's default table names.
		''' </summary>
		Public Function GetProcessesToMoveProcesses(ByVal intProductionWorkOrderProcessID As Integer, Optional ByVal blnMoveForward As Boolean = True) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_processes_move_get_processes", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@id", intProductionWorkOrderProcessID)
			If (blnMoveForward) Then
				objDB.Add("@MoveForwards", 1)
			Else
				objDB.Add("@MoveForwards", 0)
			End If

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
		End Function

		''' <summary>
		''' Delegates to the inherited Search, passing tarrParameters on unchanged; the constructor
		''' sets StoredProcSearch to the move-history search procedure.
		''' </summary>
		Public Function SearchProductionProcessMoveHistory(ByVal tarrParameters() As Object) As dataset

			Return Search(tarrParameters)

		End Function

		''' <summary>
		''' Sends the selected rows as XML, plus the folder of the executing assembly as ClientPath.
		''' It then shapes the two returned result sets into a main workstation table and an
		''' alternate workstation table linked on OutputID.
		''' </summary>
		Public Function ProductionControlProcessSendCAMDetails(ByVal objDSProductionControl As DataSet) As DataSet


			Dim objDB As New Support.Database("p_obj_production_control_processes_send_cam_details", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@xml", objDSProductionControl.GetXml)
			objDB.Add("@ClientPath", System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
			dsReturn.Tables(0).TableName = "Workstations"
			dsReturn.Tables(1).TableName = "AlternateWorkstations"

			'add the table type column on two table so can mark which one is alternate workstaion and which not
			dsReturn.Tables("Workstations").Columns.Add("TableType", GetType(System.Byte))
			dsReturn.Tables("AlternateWorkstations").Columns.Add("TableType", GetType(System.Byte))
			Dim dtrRow As DataRow
			For Each dtrRow In dsReturn.Tables("Workstations").Rows
				dtrRow("TableType") = 1    'MAIN WorkStation
			Next


			For Each drow As DataRow In dsReturn.Tables("AlternateWorkstations").Rows
				drow("TableType") = 2         'Alternate WorkStation
			Next
			Dim paritioncols(1) As DataColumn
			paritioncols(0) = dsReturn.Tables("Workstations").Columns("OutputID")

			dsReturn.Tables("Workstations").PrimaryKey = paritioncols


			' The relation is created without constraints (last argument False), so an alternate
			' row whose OutputID matches no main workstation is still accepted. Callers can pass
			' this relation to GetChildRows to list the alternates of each main workstation.
			dsReturn.Relations.Add("AlternateWorkstations", dsReturn.Tables(0).Columns("OutputID"), dsReturn.Tables(1).Columns("OutputID"), False)

			Return dsReturn
		End Function


		''' <summary>
		''' Passes the session GUID to the CAM session-clearing procedure; nothing is returned to
		''' the caller.
		''' </summary>
		Public Sub ClearSessionCAM(ByVal pstrSessionGUID As String)

			Dim objDB As New Support.Database("p_obj_production_control_processes_cleare_session_cam", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@SessionGUID", pstrSessionGUID)
			Dim dsreturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)


		End Sub


		''' <summary>
		''' Sends the DSTV-plus records as XML and names the two returned result sets InventoryItem
		''' and MarkItem, in that order.
		''' </summary>
		Public Function ProductionControlGetDSTVPlusData(ByVal dsDSTVPlusRecords As DataSet) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_processes_get_nested_bar_data", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@xml", dsDSTVPlusRecords.GetXml)
			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

			dsReturn.Tables(0).TableName = "InventoryItem"
			dsReturn.Tables(1).TableName = "MarkItem"


			Return dsReturn
		End Function

		''' <summary>
		''' Fetches load data for stages, processes and workstations, using the same kind of filters
		''' as GetProcesses. Current is sent as given (default 0), and the closed-work-order flag is
		''' sent as 0/1.
		''' </summary>
		Public Function GetProductionWorkLoadedData(Optional ByVal Current As Integer = 0, Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, Optional ByVal ItemID As Integer = -1, Optional ByVal ItemLocationID As Integer = -1, Optional ByVal DiplayClosedWorkOrders As Boolean = False) As DataSet

			Dim objDB As New Support.Database("p_obj_production_get_workloaded_data", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@Current ", Current)
			objDB.Add("@WorkOrderTypeID", WorkOrderTypeID)
			objDB.Add("@ContractID", ContractID)
			objDB.Add("@PhaseID", PhaseID)
			objDB.Add("@LotID", LotID)
			objDB.Add("@MarkID", MarkID)
			objDB.Add("@ContractItemID", ContractItemID)
			objDB.Add("@ItemID", ItemID)
			objDB.Add("@ItemLocationID ", ItemLocationID)
			objDB.Add("@DiplayClosedWorkOrders ", Math.Abs(CInt(DiplayClosedWorkOrders)))

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

			dsReturn.Tables(0).TableName = "Stages"
			dsReturn.Tables(1).TableName = "Processes"
			dsReturn.Tables(2).TableName = "Workstations"

			Return dsReturn

		End Function

		''' <summary>
		''' Sends the work-order process rows together with the process ID, the after-process ID and
		''' the batch option. Because pintBatchOption is a Byte, only values from 0 to 255 can be
		''' passed, and no result reaches the caller.
		''' </summary>
		Public Sub ProductionControlBatchUpdate(ByVal dsWorkOrderProcess As DataSet, ByVal pintProductionProcessID As Integer, ByVal pintAfterProductionProcessID As Integer, ByVal pintBatchOption As Byte)


			Dim objDB As New Support.Database("p_obj_production_control_batch_update", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@xml", dsWorkOrderProcess.GetXml)
			objDB.Add("@ProductionProcessID", pintProductionProcessID) '- the link between production process and Batch options
			objDB.Add("@AfterProductionProcessID", pintAfterProductionProcessID)   'This can be batch update or move up to 
			objDB.Add("@BatchOption", pintBatchOption)

			Dim dTemp As DataSet = CType(objDB.Execute(Support.Database.ResultType.Scalar, False, True), DataSet)


		End Sub


		''' <summary>
		''' Returns the procedure's result sets without renaming them, so callers address the tables
		''' by index or by their default names.
		''' </summary>
		Public Function GetCAMXML(ByVal ContractMarkPhaseLotItems As DataSet) As DataSet

			Dim objDB As New Support.Database("p_obj_ContractItemCAM_getXML", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@XML", ContractMarkPhaseLotItems.GetXml)

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

		End Function

		''' <summary>
		''' Like GetCAMXML, the tables are returned under their default names.
		''' </summary>
		Public Function GetDXF(ByVal DXFCuttingPlans As DataSet) As DataSet

			Dim objDB As New Support.Database("p_obj_production_control_getdxf", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@XML", DXFCuttingPlans.GetXml)

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

		End Function


		''' <summary>
		''' Reshapes a copy of the caller's dataset into the ProductionMoveProcess form the
		''' procedure reads. The incoming ProductionControlProcess table must have
		''' ProductionWorkStationID and LinkID columns, and the caller's dataset keeps its own names
		''' and columns.
		''' </summary>
		Public Function GetProcessesToMoveWithOffcuts(ByVal ProcessesDataset As DataSet) As DataSet

			'Changes to the xml here to allow schema validation - one xml for offcuts original items etc....

			Dim objRemoveFields As New ArrayList
			Dim objKeepFields As New ArrayList

			' Copy duplicates both structure and rows, so the renames and column removals below
			' affect only pdsSend.
			Dim pdsSend As DataSet = ProcessesDataset.Copy
			objKeepFields.Add("ProductionWorkOrderProcessQuantityID")
			objKeepFields.Add("ProductionWorkOrderProcessID")
			objKeepFields.Add("ItemLocationID")
			objKeepFields.Add("ProductionWorkstationID")
			objKeepFields.Add("ProcessType")
			objKeepFields.Add("QuantityAtProcess")
			objKeepFields.Add("CuttingPlanID")
			objKeepFields.Add("ContractMarkPhaseLotID")
			objKeepFields.Add("MarkID")
			objKeepFields.Add("LotID")
			objKeepFields.Add("OnHold")

			pdsSend.Tables("ProductionControlProcess").TableName = "ProductionMoveProcess"
			' The renames must come before the column filter because the keep list uses the new
			' names. Without them, ProductionWorkStationID and LinkID would be dropped.
			pdsSend.Tables("ProductionMoveProcess").Columns("ProductionWorkStationID").ColumnName = "ProductionWorkstationID"
			pdsSend.Tables("ProductionMoveProcess").Columns("LinkID").ColumnName = "CuttingPlanID"

			' Column names are collected first and removed in a second loop, because removing from
			' Columns while enumerating it throws InvalidOperationException. Example: a table with
			' ProductionWorkOrderProcessID, Description and OnHold keeps the first and the last
			' and drops Description.
			For Each dc As DataColumn In pdsSend.Tables("ProductionMoveProcess").Columns
				If Not objKeepFields.Contains(dc.ColumnName) Then
					objRemoveFields.Add(dc.ColumnName)
				End If

			Next

			For Each sColumn As String In objRemoveFields
				pdsSend.Tables("ProductionMoveProcess").Columns.Remove(sColumn)
			Next

			Dim objDB As New Support.Database("p_obj_production_control_getprocesses_tomove_with_offcuts", ConnectString, True)
			Dim objDataSet As DataSet

			objDB.Add("@username", UserName)
			objDB.Add("@xml", pdsSend.GetXml)
			objDataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
			' Two result sets are expected: allocations first, then the item listing.
			objDataSet.Tables(0).TableName = "NestingResultAllocation"
			objDataSet.Tables(1).TableName = "NestingResultItemListing"

			' The ItemSource relation, created without constraints, links each allocation to its
			' item-listing rows. MoveProcessesWithOffcuts removes the relation by this exact name,
			' so the two methods must use the same name.
			objDataSet.Relations.Add("ItemSource", objDataSet.Tables("NestingResultAllocation").Columns("NestingResultAllocationID"), objDataSet.Tables("NestingResultItemListing").Columns("NestingResultAllocationID"), False)

			Return objDataSet

		End Function

		''' <summary>
		''' Takes the dataset built by GetProcessesToMoveWithOffcuts after rows have been marked
		''' Complete. It keeps only the completed item rows, copies each allocation's offcut values
		''' onto its items, and sends the flattened ProductionControlProcess table with the filters
		''' and employee to the move procedure.
		''' </summary>
		Public Sub MoveProcessesWithOffcuts(ByVal pobjDataSet As DataSet, Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, Optional ByVal ProductionStageID As Integer = -1, Optional ByVal ProductionProcessID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1, Optional ByVal pintEmployeeID As Integer = 0, Optional ByVal MovedOn As String = "")


			Dim objDB As Support.Database
			Dim objRemoveFields As New ArrayList
			Dim objKeepFields As New ArrayList

			'copy dataset due to flattening
			Dim pdsSend As DataSet = pobjDataSet.Copy
			Dim drItem, drJoin, drRow As DataRow


			'On copy we want to delete all nonhandled items almost ready to pass back down.

			For Each drItem In pdsSend.Tables("NestingResultItemListing").Rows
				' Delete on a row loaded from the database only marks it Deleted, so the
				' enumeration continues. Select later skips these rows and AcceptChanges drops
				' them. The CType cast requires Complete to be non-null on every row.
				If CType(drItem("Complete"), Boolean) = False Then
					drItem.Delete()
				End If
			Next


			'New Columns for offcuts
			pdsSend.Tables("NestingResultItemListing").Columns.Add("OffcutLength", GetType(System.Double))
			pdsSend.Tables("NestingResultItemListing").Columns.Add("OffcutWidth", GetType(System.Double))
			pdsSend.Tables("NestingResultItemListing").Columns.Add("OffcutArea", GetType(System.Double))
			pdsSend.Tables("NestingResultItemListing").Columns.Add("OffcutDXF", GetType(System.String))


			For Each drItem In pdsSend.Tables("NestingResultAllocation").Rows
				' Select's default row-state filter skips the rows marked Deleted above, so only
				' completed items receive offcut values. Example: an allocation with
				' NestingResultAllocationID 7 and OffcutLength 250 writes 250 into every remaining
				' item row whose NestingResultAllocationID is 7.
				For Each drJoin In pdsSend.Tables("NestingResultItemListing").Select("NestingResultAllocationID=" & drItem("NestingResultAllocationID").ToString)
					drJoin("OffcutLength") = drItem("OffcutLength")
					drJoin("OffcutWidth") = drItem("OffcutWidth")
					drJoin("OffcutArea") = drItem("OffcutArea")
					drJoin("OffcutDXF") = drItem("OffcutDXF")
				Next
			Next

			' The relation must be removed before its parent table, because a table that a
			' relation still uses cannot be removed from the dataset.
			pdsSend.Relations.Remove("ItemSource")
			pdsSend.Tables.Remove("NestingResultAllocation")
			' The item table takes the name ProductionControlProcess, which is the name the column
			' filter below looks up.
			pdsSend.Tables("NestingResultItemListing").TableName = "ProductionControlProcess"


			'Accept changes so delete rowstate cleared 
			pdsSend.AcceptChanges()

			' Unlike the keep list in GetProcessesToMoveWithOffcuts, OnHold is not kept here,
			' while the four offcut columns added above are.
			objKeepFields.Add("ProductionWorkOrderProcessQuantityID")
			objKeepFields.Add("ProductionWorkOrderProcessID")
			objKeepFields.Add("ItemLocationID")
			objKeepFields.Add("ProductionWorkstationID")
			objKeepFields.Add("ProcessType")
			objKeepFields.Add("QuantityAtProcess")
			objKeepFields.Add("CuttingPlanID")
			objKeepFields.Add("ContractMarkPhaseLotID")
			objKeepFields.Add("MarkID")
			objKeepFields.Add("LotID")
			objKeepFields.Add("OffcutLength")
			objKeepFields.Add("OffcutWidth")
			objKeepFields.Add("OffcutArea")
			objKeepFields.Add("OffcutDXF")

			For Each dc As DataColumn In pdsSend.Tables("ProductionControlProcess").Columns
				If Not objKeepFields.Contains(dc.ColumnName) Then
					objRemoveFields.Add(dc.ColumnName)
				End If

			Next

			For Each sColumn As String In objRemoveFields
				pdsSend.Tables("ProductionControlProcess").Columns.Remove(sColumn)
			Next

			objDB = New Support.Database("p_obj_production_control_move_processes_with_offcuts", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@xml", pdsSend.GetXml)
			objDB.Add("@EmployeeID", pintEmployeeID)

			objDB.Add("@WorkOrderTypeID", WorkOrderTypeID)
			objDB.Add("@ContractID", ContractID)
			objDB.Add("@PhaseID", PhaseID)
			objDB.Add("@LotID", LotID)
			objDB.Add("@MarkID", MarkID)
			objDB.Add("@ContractItemID", ContractItemID)
			objDB.Add("@ProductionStageID", ProductionStageID)
			objDB.Add("@ProductionProcessID", ProductionProcessID)
			objDB.Add("@ProductionWorkStationID", ProductionWorkStationID)

			' As in ProcessesMove, MovedOn is sent only when it is non-empty.
			If MovedOn <> "" Then objDB.Add("@MovedOn", MovedOn)


			' The scalar result is discarded, so the caller sees nothing beyond any exception that
			' Execute raises.
			objDB.Execute(Support.Database.ResultType.Scalar, False, True)

		End Sub

	End Class
End Namespace
