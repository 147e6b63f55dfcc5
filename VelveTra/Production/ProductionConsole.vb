' Wraps the production console's stored procedures: it loads process rows for a grid, sends
' selected rows back as XML to start, cancel, stop or move them, and lists inventory items by
' cutting plan. GetProcesses returns a table named ProductionConsoleProcess, and the action
' methods read that table by name. For nesting batches, GetProcessesToMoveWithOffcuts returns a
' pair of tables linked by the ItemSource relation. StopProcessesWithOffcuts and
' MoveProcessesWithOffcuts expect that same shape and flatten it back into a
' ProductionConsoleProcess table before sending it. Most calls that take an employee dataset send
' employee XML built by cloning it and importing the selected LookupID row.
Imports VelveTra.Support

Namespace Production
''' <summary>
''' Keeps no state of its own beyond the inherited UserName and ConnectString, and each call builds
''' a fresh Database command.
''' </summary>
Public Class ProductionConsole
    Inherits Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, _
                      ByVal tstrConnectString As String)

        ' Init base class.
        MyBase.New(tstrUserName, tstrConnectString)

        ' Initial table alias.
        TableAlias1 = "ProductionConsole"

        ' No special mapping so just initialize these to empty strings.
        TableAlias2 = ""
        TableAlias3 = ""
        TableAlias4 = ""
        TableAlias5 = ""
        TableAlias6 = ""

        ' Set all table alias to empty strings, as we are not concerned with persisting information about this object.
        TableAliasSearch = ""

        ' Every public method names its stored procedure directly when it builds a Database, so
        ' the base-class procedure slots below are left empty.
        StoredProcInsert = ""

        StoredProcUpdate = ""

        StoredProcDelete = ""

        StoredProcSearch = ""

        StoredProcGetByID = ""

    End Sub

    ''' <summary>
    ''' The filter IDs are passed to the procedure unchanged, so a caller's "no filter" value must
    ''' be one the procedure accepts. Unlike FacilityID, none of them are dropped from the call.
    ''' </summary>
    Public Function GetProcesses(ByVal pintProcessView As Byte, ByVal WorkOrderTypeID As Integer, _
         ByVal ContractID As Integer, ByVal PhaseID As Integer, ByVal LotID As Integer, ByVal MarkID As Integer, _
         ByVal ContractItemID As Integer, ByVal ProductionStageID As Integer, ByVal ProductionProcessID As Integer, _
         ByVal ProductionWorkStationID As Integer, ByVal DisplayInstances As Boolean, ByVal ReturnTotals As Boolean _
          , ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer, Optional ByVal FacilityID As Integer = -1) As DataSet
        'get processes
        Dim db As Database
        Dim ds As DataSet
        Dim dsEmployee As DataSet


        db = New Database("p_obj_production_console_getprocesses", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@WorkOrderTypeID", WorkOrderTypeID)
        db.Add("@ContractID", ContractID)
        db.Add("@PhaseID", PhaseID)
        db.Add("@LotID", LotID)
        db.Add("@MarkID", MarkID)
        db.Add("@ContractItemID", ContractItemID)
        db.Add("@ProductionStageID", ProductionStageID)
        db.Add("@ProductionProcessID", ProductionProcessID)
        db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        db.Add("@ReturnTotals", ReturnTotals)

        ' The Byte view code is widened with CInt before it is added, the same way GetBatchTotals
        ' sends it.
        db.Add("@ProcessView", CInt(pintProcessView))
        db.Add("@DisplayInstances", DisplayInstances)

        ' -1 means no facility, and in that case @LocationFacilityID is left off the call entirely
        ' rather than being sent as -1.
        If FacilityID <> -1 Then
            db.Add("@LocationFacilityID", FacilityID)
        End If

        ' Clone copies only the employee table's schema, so the XML carries no employee rows
        ' unless an employee is selected. For example, SelectedEmployeeID = 0 sends the empty
        ' schema, while 5 imports the single row matching "LookupID=5".
        dsEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            ' First throws if no row has that LookupID, so a selected ID must exist in
            ' EmployeeDataSet. Table 0 is used by position, not by name.
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        db.Add("@Employees", dsEmployee.GetXml)

        ds = db.Execute(Database.ResultType.DataSet, False, True)

        ' Other methods look this table up by the name ProductionConsoleProcess, so changing the
        ' name breaks StopProcesses, MoveProcesses and GetProcessesToMoveWithOffcuts.
        ds.Tables(0).TableName = "ProductionConsoleProcess"
        ' A second result table is named Totals only when exactly two tables come back. Any
        ' further tables keep the names the data layer gave them.
        If ds.Tables.Count = 2 Then
            ds.Tables(1).TableName = "Totals"
        End If

        Return ds

    End Function

    Public Sub StartProcesses(ByVal pobjDataSet As DataSet, ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer, ByVal DisplayInstances As Boolean, ByVal WorkOrderTypeID As Integer)

        Dim db As New Database("p_obj_production_console_action_processes", ConnectString, True)
        Dim dsEmployee As DataSet

        db.Add("@username", UserName)
        db.Add("@xml", pobjDataSet.GetXml())
        ' StartProcesses sends 0, StopProcesses and StopProcessesWithOffcuts send 2, and
        ' CancelProcesses sends 3. All of them go to the same procedure name.
        db.Add("@ModificationType", 0)

        db.Add("@DisplayInstances", DisplayInstances)

        db.Add("@WorkOrderTypeID", WorkOrderTypeID)

        ' Here the employee rows keep every column, unlike in StopProcesses, where the employee
        ' table is trimmed to LookupID.
        dsEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        db.Add("@Employees", dsEmployee.GetXml)

        db.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    Public Sub CancelProcesses(ByVal pobjDataSet As DataSet, ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer)

        Dim db As New Database("p_obj_production_console_action_processes", ConnectString, True)
        Dim dsEmployee As DataSet

        db.Add("@username", UserName)
        db.Add("@xml", pobjDataSet.GetXml())
        db.Add("@ModificationType", 3)

        dsEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        db.Add("@Employees", dsEmployee.GetXml)

        db.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' No copy is taken, so the column trimming below removes columns from the caller's own
    ''' ProductionConsoleProcess table. A grid bound to that table loses those columns after this
    ''' call.
    ''' </summary>
    Public Sub StopProcesses(ByVal pobjDataSet As DataSet, ByVal WorkOrderTypeID As Integer, _
                             ByVal ContractID As Integer, ByVal PhaseID As Integer, ByVal LotID As Integer, ByVal MarkID As Integer, _
                             ByVal ContractItemID As Integer, ByVal ProductionStageID As Integer, ByVal ProductionProcessID As Integer, _
                             ByVal ProductionWorkStationID As Integer, ByVal BatchProcess As Boolean, ByVal MoveToQuantity As Integer, _
                             ByVal MovedOn As String, ByVal DisplayInstances As Boolean _
                             , ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer, Optional ByVal FacilityID As Integer = -1)

        Dim db As Database


        Dim arlFinalExpectedColumns As New ArrayList
        Dim arlDataSetColumns As New ArrayList
        Dim col As DataColumn
        Dim strColumn As String

        Dim dsEmployee As DataSet

        dsEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If


        ' This whitelist fixes the columns that go into the @xml payload. Any other column in the
        ' grid table is dropped. The list includes WIPBatch, which MoveProcesses does not send.
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessQuantityID")
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessID")
        arlFinalExpectedColumns.Add("ItemLocationID")
        arlFinalExpectedColumns.Add("ProductionWorkstationID")
        arlFinalExpectedColumns.Add("ProcessType")
        arlFinalExpectedColumns.Add("QuantityAtProcess")
        arlFinalExpectedColumns.Add("CuttingPlanID")
        arlFinalExpectedColumns.Add("ContractMarkPhaseLotID")
        arlFinalExpectedColumns.Add("MarkID")
        arlFinalExpectedColumns.Add("LotID")
        arlFinalExpectedColumns.Add("WIPBatch")
        arlFinalExpectedColumns.Add("OffcutLength")
        arlFinalExpectedColumns.Add("OffcutWidth")
        arlFinalExpectedColumns.Add("OffcutArea")
        arlFinalExpectedColumns.Add("OffcutDXF")

        ' Names are gathered first and removed in a second loop, because removing columns while
        ' enumerating the same Columns collection would throw.
        For Each col In pobjDataSet.Tables("ProductionConsoleProcess").Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            pobjDataSet.Tables("ProductionConsoleProcess").Columns.Remove(strColumn)
        Next

        arlFinalExpectedColumns.Clear()
        arlDataSetColumns.Clear()

        ' The employee XML is reduced to the LookupID column, so the procedure receives only the
        ' selected employee's ID.
        arlFinalExpectedColumns.Add("LookupID")

        For Each col In dsEmployee.Tables(0).Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            dsEmployee.Tables(0).Columns.Remove(strColumn)
        Next


        db = New Database("p_obj_production_console_action_processes", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", pobjDataSet.GetXml())
        ' The filter IDs, batch flag and target quantity travel alongside the row XML, so the
        ' procedure gets both the selected rows and the current grid filter.
        db.Add("@ModificationType", 2)

        db.Add("@WorkOrderTypeID", WorkOrderTypeID)
        db.Add("@ContractID", ContractID)
        db.Add("@PhaseID", PhaseID)
        db.Add("@LotID", LotID)
        db.Add("@MarkID", MarkID)
        db.Add("@ContractItemID", ContractItemID)
        db.Add("@ProductionStageID", ProductionStageID)
        db.Add("@ProductionProcessID", ProductionProcessID)
        db.Add("@ProductionWorkStationID", ProductionWorkStationID)

        db.Add("@BatchProcess", BatchProcess)
        db.Add("@MoveToQuantity", MoveToQuantity)

        db.Add("@DisplayInstances", DisplayInstances)

        db.Add("@Employees", dsEmployee.GetXml)


        ' As in GetProcesses, -1 keeps @LocationFacilityID out of the call.
        If FacilityID <> -1 Then
            db.Add("@LocationFacilityID", FacilityID)
        End If

        ' An empty MovedOn string leaves @MovedOn off the call. Any non-empty text is passed as a
        ' string without being parsed here.
        If MovedOn <> "" Then
            db.Add("@MovedOn", MovedOn)
        End If

        db.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Function GetBatchTotals(ByVal pobjDataSet As DataSet, ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer, ByVal pintProcessView As Byte) As DataSet

        Dim db As Database
        Dim ds As DataSet
        Dim dsEmployee As DataSet

        dsEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        db = New Database("p_obj_production_console_getprocesses", ConnectString, True)

        db.Add("@username", UserName)

        db.Add("@xml", pobjDataSet.GetXml())
        db.Add("@ProcessView", CInt(pintProcessView))

        db.Add("@Employees", dsEmployee.GetXml)


        ds = db.Execute(Database.ResultType.DataSet, False, True)

        ' Only table 0 is renamed. The employee XML here keeps all employee columns.
        ds.Tables(0).TableName = "BatchTotals"
        Return ds

    End Function

    ''' <summary>
    ''' Asks for inventory items for the distinct cutting plans found in the first table of the
    ''' given dataset.
    ''' </summary>
    Public Function GetItemInventoryList(ByRef pobjDataSet As DataSet) As DataSet

        Dim db As Database
        Dim dt As DataTable
        Dim dsRequest As DataSet
        Dim dsRepo As DataSet

        ' ToTable(True, ...) keeps one row per distinct value. For example, plan IDs 7, 7 and 9
        ' become two rows, 7 and 9. The dataset is read by position, table 0, not by name.
        dt = pobjDataSet.Tables(0).DefaultView.ToTable(True, "cuttingPlanID")
        ' The new DataSet's name becomes the root element of the XML sent as @xml.
        dsRequest = New DataSet("cuttingPlans")
        dsRequest.Tables.Add(dt)

        db = New Database("p_obj_production_console_get_inventory_items", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", dsRequest.GetXml)

        dsRepo = db.Execute(Database.ResultType.DataSet, False, True)


        ' The first returned table is renamed ProductionConsoleExchangeBarSelect, and any other
        ' tables are returned unchanged.
        dsRepo.Tables(0).TableName = "ProductionConsoleExchangeBarSelect"


        Return dsRepo

    End Function

    ''' <summary>
    ''' Every filter ID defaults to -1 and is always sent, even at its default. FacilityID and
    ''' MovedOn are the only values dropped when left at their defaults.
    ''' </summary>
    Public Sub MoveProcesses(ByVal pobjDataSet As DataSet, _
                             Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, _
                             Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, _
                             Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, _
                             Optional ByVal ProductionStageID As Integer = -1, Optional ByVal ProductionProcessID As Integer = -1, _
                             Optional ByVal ProductionWorkStationID As Integer = -1, Optional ByVal MoveToQuantity As Integer = -1, _
                             Optional ByVal pintEmployeeID As Integer = 0, Optional ByVal MovedOn As String = "", Optional ByVal DisplayInstances As Boolean = False _
                             , Optional ByVal FacilityID As Integer = -1)

        Dim db As Database


        Dim arlFinalExpectedColumns As New ArrayList
        Dim arlDataSetColumns As New ArrayList
        Dim col As DataColumn
        Dim strColumn As String
        Dim dsIn As DataSet


        ' Works on a copy, so the caller's table keeps all its columns, unlike in StopProcesses.
        dsIn = pobjDataSet.Copy()

        ' Same whitelist as StopProcesses but without WIPBatch, so a batch identifier on the grid
        ' rows is not sent to the move procedure.
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessQuantityID")
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessID")
        arlFinalExpectedColumns.Add("ItemLocationID")
        arlFinalExpectedColumns.Add("ProductionWorkstationID")
        arlFinalExpectedColumns.Add("ProcessType")
        arlFinalExpectedColumns.Add("QuantityAtProcess")
        arlFinalExpectedColumns.Add("CuttingPlanID")
        arlFinalExpectedColumns.Add("ContractMarkPhaseLotID")
        arlFinalExpectedColumns.Add("MarkID")
        arlFinalExpectedColumns.Add("LotID")
        arlFinalExpectedColumns.Add("OffcutLength")
        arlFinalExpectedColumns.Add("OffcutWidth")
        arlFinalExpectedColumns.Add("OffcutArea")
        arlFinalExpectedColumns.Add("OffcutDXF")

        For Each col In dsIn.Tables("ProductionConsoleProcess").Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            dsIn.Tables("ProductionConsoleProcess").Columns.Remove(strColumn)
        Next

        db = New Database("p_obj_production_console_move_processes", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", dsIn.GetXml())

        ' The employee is sent as a plain ID here rather than as employee XML. The default of 0 is
        ' sent as is.
        db.Add("@EmployeeID", pintEmployeeID)

        db.Add("@WorkOrderTypeID", WorkOrderTypeID)
        db.Add("@ContractID", ContractID)
        db.Add("@PhaseID", PhaseID)
        db.Add("@LotID", LotID)
        db.Add("@MarkID", MarkID)
        db.Add("@ContractItemID", ContractItemID)
        db.Add("@ProductionStageID", ProductionStageID)
        db.Add("@ProductionProcessID", ProductionProcessID)
        db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        db.Add("@MoveToQuantity", MoveToQuantity)
        db.Add("@DisplayInstances", DisplayInstances)


        If FacilityID <> -1 Then
            db.Add("@LocationFacilityID", FacilityID)
        End If

        ' As in StopProcesses, empty text means @MovedOn is not supplied.
        If MovedOn <> "" Then
            db.Add("@MovedOn", MovedOn)
        End If

        db.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Sends a trimmed copy of the selected console rows to the to-move procedure. It then tags
    ''' each returned item row with its batch and completion state, matching each item row against
    ''' the caller's original rows.
    ''' </summary>
    Public Function GetProcessesToMoveWithOffcuts(ByVal ProcessesDataset As DataSet, ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer) As DataSet

        Dim db As Database
        Dim DsWIPItems As DataSet
        Dim DrowsWIPItems() As DataRow

        Dim arlFinalExpectedColumns As New ArrayList
        Dim arlDataSetColumns As New ArrayList
        Dim col As DataColumn
        Dim strColumn As String
        Dim ds As DataSet

        Dim dsSelectedEmployee As DataSet


        '--- Get WIP Items ---------------------------------------

        'Create new copy of the data, clone drops all rows leaving just the schema
        ds = ProcessesDataset.Copy()

        ' First again requires the selected LookupID to be present in EmployeeDataSet.
        dsSelectedEmployee = EmployeeDataSet.Clone()
        If SelectedEmployeeID > 0 Then
            dsSelectedEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        ' This list keeps OnHold and leaves out WIPBatch and the offcut columns, which the Stop
        ' and Move payloads include.
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessQuantityID")
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessID")
        arlFinalExpectedColumns.Add("ItemLocationID")
        arlFinalExpectedColumns.Add("ProductionWorkstationID")
        arlFinalExpectedColumns.Add("ProcessType")
        arlFinalExpectedColumns.Add("QuantityAtProcess")
        arlFinalExpectedColumns.Add("CuttingPlanID")
        arlFinalExpectedColumns.Add("ContractMarkPhaseLotID")
        arlFinalExpectedColumns.Add("MarkID")
        arlFinalExpectedColumns.Add("LotID")
        arlFinalExpectedColumns.Add("OnHold")

        ' Renaming the table changes the element name in the XML sent below from
        ' ProductionConsoleProcess to ProductionMoveProcess.
        ds.Tables("ProductionConsoleProcess").TableName = "ProductionMoveProcess"

        For Each col In ds.Tables("ProductionMoveProcess").Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            ds.Tables("ProductionMoveProcess").Columns.Remove(strColumn)
        Next

        db = New Database("p_obj_production_console_getprocesses_tomove", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", ds.GetXml)
        db.Add("@Employees", dsSelectedEmployee.GetXml)

        ' The result must contain at least two tables. Tables(1) throws if the procedure returns
        ' fewer.
        DsWIPItems = db.Execute(Database.ResultType.DataSet, False, True)

        DsWIPItems.Tables(0).TableName = "NestingResultAllocation"
        DsWIPItems.Tables(1).TableName = "NestingResultItemListing"
        ' Links each allocation to its item rows through NestingResultAllocationID. With
        ' constraints off, item rows without a matching allocation do not raise errors.
        ' StopProcessesWithOffcuts and MoveProcessesWithOffcuts remove this relation by the name
        ' ItemSource.
        DsWIPItems.Relations.Add("ItemSource", _
                                 DsWIPItems.Tables("NestingResultAllocation").Columns("NestingResultAllocationID"), _
                                 DsWIPItems.Tables("NestingResultItemListing").Columns("NestingResultAllocationID"), False)

        ' Added here because the item rows come back without a WIPBatch value, which is copied in
        ' from the caller's rows below.
        DsWIPItems.Tables("NestingResultItemListing").Columns.Add("WIPBatch", GetType(System.String))

        ' Loops over the caller's untrimmed rows, because the trimmed copy no longer has the
        ' WIPBatch column read below.
        For Each DrProcess As DataRow In ProcessesDataset.Tables("ProductionConsoleProcess").Rows

            ' Rows are matched by ProductionWorkOrderProcessQuantityID when it is present, and
            ' otherwise by the composite key below.
            If Not IsDBNull(DrProcess("ProductionWorkOrderProcessQuantityID")) Then
                DrowsWIPItems = DsWIPItems.Tables("NestingResultItemListing").Select("ProductionWorkOrderProcessQuantityID=" & DrProcess("ProductionWorkOrderProcessQuantityID").ToString())
            Else
                ' Nullable keys become "Is Null" because "=" never matches DBNull in a filter. For
                ' example, a null CuttingPlanID gives "... And CuttingPlanID Is Null", while 42
                ' gives "... And CuttingPlanID=42". The other key columns must be non-null, or the
                ' filter text is left incomplete and Select raises an error.
                DrowsWIPItems = DsWIPItems.Tables("NestingResultItemListing").Select("ProductionWorkOrderProcessID=" & DrProcess("ProductionWorkOrderProcessID").ToString() & _
                                                                                     " And ItemLocationID=" & DrProcess("ItemLocationID").ToString() & _
                                                                                     " And ProductionWorkstationID=" & DrProcess("ProductionWorkstationID").ToString() & _
                                                                                     " And MarkID=" & DrProcess("MarkID").ToString() & _
                                                                                     " And LotID=" & DrProcess("LotID").ToString() & _
                                                                                     " And ProcessType=" & DrProcess("ProcessType").ToString() & _
                                                                                     " And ContractMarkPhaseLotID" & _
                                                                                         If(IsDBNull(DrProcess("ContractMarkPhaseLotID")), " Is Null", "=" & DrProcess("ContractMarkPhaseLotID").ToString()) & _
                                                                                     " And CuttingPlanID" & _
                                                                                         If(IsDBNull(DrProcess("CuttingPlanID")), " Is Null", "=" & DrProcess("CuttingPlanID").ToString()))
            End If

            For Each DrWIPItems As DataRow In DrowsWIPItems

                'Populate WIP Batch on Process easy enough as it is populated with Auto Nesting. 
                'For Completed Nesting Batches we store the WIPBatch identfiier with the WorkOrderProcessQuantityID.
                If Not IsDBNull(DrProcess("WIPBatch")) Then
                    DrWIPItems("WIPBatch") = DrProcess("WIPBatch")
                End If


                'When a Nesting Item is marked N/C it is reprocessed rather than moving on
                If Not IsDBNull(DrWIPItems("WIPStatus")) Then
                    If DrWIPItems("WIPStatus") = 2 Then
                        DrWIPItems("Complete") = False
                    End If
                End If
            Next
        Next

        'Push through updates made to WIPBatch. Otherwise table does not report back to caller as modified so it does not get updated back to grid.
        DsWIPItems.Tables("NestingResultItemListing").AcceptChanges()

        Return DsWIPItems

    End Function

    ''' <summary>
    ''' Expects the two-table dataset from GetProcessesToMoveWithOffcuts, with any edits the caller
    ''' made. It flattens that dataset into a ProductionConsoleProcess table carrying offcut sizes
    ''' and sends it through the same stop action as StopProcesses.
    ''' </summary>
    Public Sub StopProcessesWithOffcuts(ByVal pobjDataSet As DataSet, ByVal WorkOrderTypeID As Integer, _
                       ByVal ContractID As Integer, ByVal PhaseID As Integer, ByVal LotID As Integer, ByVal MarkID As Integer, _
                       ByVal ContractItemID As Integer, ByVal ProductionStageID As Integer, ByVal ProductionProcessID As Integer, _
                       ByVal ProductionWorkStationID As Integer, ByVal MovedOn As String, _
                       ByVal EmployeeDataSet As DataSet, ByVal SelectedEmployeeID As Integer, Optional ByVal FacilityID As Integer = -1)

        Dim db As Database
        Dim dr As DataRow
        Dim drPR As DataRow
        Dim col As DataColumn
        Dim dsEmployee As DataSet
        Dim dsIn As DataSet
        Dim strColumn As String
        Dim arlFinalExpectedColumns As New ArrayList
        Dim arlDataSetColumns As New ArrayList

        dsEmployee = EmployeeDataSet.Clone()
        ' Copy keeps the caller's two-table dataset intact while tables and the relation are
        ' removed below.
        dsIn = pobjDataSet.Copy

        '--- Assign WIP Offcuts to processes for updates.

        If SelectedEmployeeID > 0 Then
            dsEmployee.Tables(0).ImportRow(EmployeeDataSet.Tables(0).Select("LookupID=" & SelectedEmployeeID.ToString()).First())
        End If

        ' The offcut columns start as DBNull. Item rows with no matching allocation keep DBNull
        ' when sent.
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutLength", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutWidth", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutArea", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutDXF", GetType(System.String))

        ' Every item row under one allocation gets that allocation's offcut values. For example,
        ' allocation 12 with OffcutLength 350 writes 350 into each item row whose
        ' NestingResultAllocationID is 12.
        For Each dr In dsIn.Tables("NestingResultAllocation").Rows
            For Each drPR In dsIn.Tables("NestingResultItemListing").Select("NestingResultAllocationID=" & dr("NestingResultAllocationID").ToString())
                drPR("OffcutLength") = dr("OffcutLength")
                drPR("OffcutWidth") = dr("OffcutWidth")
                drPR("OffcutArea") = dr("OffcutArea")
                drPR("OffcutDXF") = dr("OffcutDXF")
            Next
        Next

        ' The relation has to be removed before its parent table, because a table that takes part
        ' in a relation cannot be removed from the DataSet.
        dsIn.Relations.Remove("ItemSource")
        dsIn.Tables.Remove("NestingResultAllocation")
        ' After the rename, the XML uses the same element name as the StopProcesses payload.
        dsIn.Tables("NestingResultItemListing").TableName = "ProductionConsoleProcess"
        dsIn.AcceptChanges()
        
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessQuantityID")
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessID")
        arlFinalExpectedColumns.Add("ItemLocationID")
        arlFinalExpectedColumns.Add("ProductionWorkstationID")
        arlFinalExpectedColumns.Add("ProcessType")
        arlFinalExpectedColumns.Add("QuantityAtProcess")
        arlFinalExpectedColumns.Add("CuttingPlanID")
        arlFinalExpectedColumns.Add("ContractMarkPhaseLotID")
        arlFinalExpectedColumns.Add("MarkID")
        arlFinalExpectedColumns.Add("LotID")
        arlFinalExpectedColumns.Add("WIPBatch")
        arlFinalExpectedColumns.Add("OffcutLength")
        arlFinalExpectedColumns.Add("OffcutWidth")
        arlFinalExpectedColumns.Add("OffcutArea")
        arlFinalExpectedColumns.Add("OffcutDXF")
        ' Complete is kept here, so rows the caller marked incomplete are still sent with their
        ' flag. MoveProcessesWithOffcuts instead deletes such rows before sending.
        arlFinalExpectedColumns.Add("Complete")

        For Each col In dsIn.Tables("ProductionConsoleProcess").Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            dsIn.Tables("ProductionConsoleProcess").Columns.Remove(strColumn)
        Next

        arlFinalExpectedColumns.Clear()
        arlDataSetColumns.Clear()

        arlFinalExpectedColumns.Add("LookupID")

        For Each col In dsEmployee.Tables(0).Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            dsEmployee.Tables(0).Columns.Remove(strColumn)
        Next

        db = New Database("p_obj_production_console_action_processes", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", dsIn.GetXml())
        db.Add("@ModificationType", 2)

        db.Add("@WorkOrderTypeID", WorkOrderTypeID)
        db.Add("@ContractID", ContractID)
        db.Add("@PhaseID", PhaseID)
        db.Add("@LotID", LotID)
        db.Add("@MarkID", MarkID)
        db.Add("@ContractItemID", ContractItemID)
        db.Add("@ProductionStageID", ProductionStageID)
        db.Add("@ProductionProcessID", ProductionProcessID)
        db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        ' DisplayInstances is fixed at 1 here rather than taken from the caller.
        db.Add("@DisplayInstances", 1)

        db.Add("@Employees", dsEmployee.GetXml)


        If FacilityID <> -1 Then
            db.Add("@LocationFacilityID", FacilityID)
        End If

        If MovedOn <> "" Then
            db.Add("@MovedOn", MovedOn)
        End If

        db.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Does the same flattening as StopProcessesWithOffcuts, but first drops item rows not marked
    ''' Complete, and then calls the move procedure with a plain employee ID.
    ''' </summary>
    Public Sub MoveProcessesWithOffcuts(ByVal pobjDataSet As DataSet, _
                                        Optional ByVal WorkOrderTypeID As Integer = -1, Optional ByVal ContractID As Integer = -1, _
                                        Optional ByVal PhaseID As Integer = -1, Optional ByVal LotID As Integer = -1, _
                                        Optional ByVal MarkID As Integer = -1, Optional ByVal ContractItemID As Integer = -1, _
                                        Optional ByVal ProductionStageID As Integer = -1, Optional ByVal ProductionProcessID As Integer = -1, _
                                        Optional ByVal ProductionWorkStationID As Integer = -1, _
                                        Optional ByVal pintEmployeeID As Integer = 0, Optional ByVal MovedOn As String = "", _
                                        Optional ByVal FacilityID As Integer = -1)

        Dim db As Database
        Dim dsIn As DataSet
        Dim drRow As DataRow
        Dim drGroup As DataRow
        Dim drGroupProcess As DataRow
        Dim strColumn As String
        Dim arlFinalExpectedColumns As New ArrayList
        Dim arlDataSetColumns As New ArrayList

        ' A copy is used so the deletions below do not touch the caller's grid data.
        dsIn = pobjDataSet.Copy()

        For Each drRow In dsIn.Tables("NestingResultItemListing").Rows
            ' CBool fails on DBNull, so every item row must carry a Complete value. Rows that
            ' GetProcessesToMoveWithOffcuts flagged by WIPStatus come back with Complete set to
            ' False, so they are dropped here.
            If Not CBool(drRow("Complete")) Then
                drRow.Delete()
            End If
        Next

        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutLength", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutWidth", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutArea", GetType(System.Double))
        dsIn.Tables("NestingResultItemListing").Columns.Add("OffcutDXF", GetType(System.String))

        For Each drGroup In dsIn.Tables("NestingResultAllocation").Rows
            ' Select returns only current rows by default, so rows deleted above get no offcut
            ' values.
            For Each drGroupProcess In dsIn.Tables("NestingResultItemListing").Select("NestingResultAllocationID=" & drGroup("NestingResultAllocationID").ToString())
                drGroupProcess("OffcutLength") = drGroup("OffcutLength")
                drGroupProcess("OffcutWidth") = drGroup("OffcutWidth")
                drGroupProcess("OffcutArea") = drGroup("OffcutArea")
                drGroupProcess("OffcutDXF") = drGroup("OffcutDXF")
            Next
        Next

        ' As in StopProcessesWithOffcuts, the ItemSource relation must go before its parent table
        ' can be removed.
        dsIn.Relations.Remove("ItemSource")
        dsIn.Tables.Remove("NestingResultAllocation")
        dsIn.Tables("NestingResultItemListing").TableName = "ProductionConsoleProcess"
        ' AcceptChanges commits the deletions above, which removes the incomplete rows before the
        ' XML is produced.
        dsIn.AcceptChanges()

        ' WIPBatch and Complete are not on this list, so neither is sent to the move procedure.
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessQuantityID")
        arlFinalExpectedColumns.Add("ProductionWorkOrderProcessID")
        arlFinalExpectedColumns.Add("ItemLocationID")
        arlFinalExpectedColumns.Add("ProductionWorkstationID")
        arlFinalExpectedColumns.Add("ProcessType")
        arlFinalExpectedColumns.Add("QuantityAtProcess")
        arlFinalExpectedColumns.Add("CuttingPlanID")
        arlFinalExpectedColumns.Add("ContractMarkPhaseLotID")
        arlFinalExpectedColumns.Add("MarkID")
        arlFinalExpectedColumns.Add("LotID")
        arlFinalExpectedColumns.Add("OffcutLength")
        arlFinalExpectedColumns.Add("OffcutWidth")
        arlFinalExpectedColumns.Add("OffcutArea")
        arlFinalExpectedColumns.Add("OffcutDXF")

        For Each col As DataColumn In dsIn.Tables("ProductionConsoleProcess").Columns
            If arlFinalExpectedColumns.Contains(col.ColumnName) = False Then
                arlDataSetColumns.Add(col.ColumnName)
            End If
        Next

        For Each strColumn In arlDataSetColumns
            dsIn.Tables("ProductionConsoleProcess").Columns.Remove(strColumn)
        Next

        db = New Database("p_obj_production_console_move_processes", ConnectString, True)

        db.Add("@username", UserName)
        db.Add("@xml", dsIn.GetXml())

        ' As in MoveProcesses, the employee is sent as a plain ID and no employee XML is built.
        db.Add("@EmployeeID", pintEmployeeID)

        db.Add("@WorkOrderTypeID", WorkOrderTypeID)
        db.Add("@ContractID", ContractID)
        db.Add("@PhaseID", PhaseID)
        db.Add("@LotID", LotID)
        db.Add("@MarkID", MarkID)
        db.Add("@ContractItemID", ContractItemID)
        db.Add("@ProductionStageID", ProductionStageID)
        db.Add("@ProductionProcessID", ProductionProcessID)
        db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        ' DisplayInstances is fixed at 1, matching StopProcessesWithOffcuts.
        db.Add("@DisplayInstances", 1)

        If FacilityID <> -1 Then
            db.Add("@LocationFacilityID", FacilityID)
        End If

        If MovedOn <> "" Then
            db.Add("@MovedOn", MovedOn)
        End If

        db.Execute(Database.ResultType.Scalar, False, True)

    End Sub

End Class
End Namespace
