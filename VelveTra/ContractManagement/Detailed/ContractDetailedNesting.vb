Imports VelveTra.Base
Imports VelveTra.Support
Namespace ContractManagement.Detailed
''' <summary>
''' Data access for the nesting wizard and for allocating stock and raising purchase orders. Every
''' call passes the user name and sends its table data to the stored procedure as dataset XML.
''' </summary>
Public Class ContractDetailedNesting
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        ' All aliases and stored procedure names stay empty, so this class reaches the database
        ' only through its own functions below.
        TableAlias1 = ""
        TableAlias2 = ""
        TableAlias3 = ""
        TableAlias4 = ""

        TableAliasSearch = ""

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = ""
        StoredProcGetByID = ""

    End Sub


    ''' <summary>
    ''' This function works together with set items procedures to generate
    ''' item numbers for all generated items and mark nested items. It is
    ''' also assigning lengths and adding marks including started CAMs to
    ''' the system.
    ''' </summary>
    ''' <param name="pNestResultAllocation">
    ''' Data set with following tables:
    ''' <list type="bullet">
    ''' <item>Allocations - table containing given nested items with following columns:
    ''' <list type="number">
    ''' <item>ItemLengthID - length that will be used for this allocation,</item>
    ''' <item>ItemID - item that original nested mark was assigned to,</item>
    ''' <item>MarkQuantity - how many times given length has to be considered,</item>
    ''' <item>ItemSupplierID - supplier of the stock item.</item>
    ''' </list></item>
    ''' <item>Cuts - columns containg generated marks with following columns:
    ''' <list type="number">
    ''' <item>WorkOrderID - if CutsOnly is checked this parameter points to work order * required,</item>
    ''' <item>AllocationRowID - points to the owner of this generated mark * required,</item>
    ''' <item>MarkNumber - number of the mark * required,</item>
    ''' <item>MarkDetail - detail of the mark - needed for matching existing project,</item>
    ''' <item>MarkLength - given length * required,</item>
    ''' <item>CAM - of CAM code if CAM is started,</item>
    ''' <item>DrawingRevisionID - related to CAM,</item>
    ''' <item>XCoordinate - related to CAM,</item>
    ''' <item>YCoordinate - related to CAM,</item>
    ''' <item>Annotation - main comment for the mark,</item>
    ''' <item>User - creator of the mark.</item>
    ''' </list></item>
    ''' </list>
    ''' </param>
    Public Function AllocateandOrder(ByVal pID As Integer, ByVal pNestResultAllocation As DataSet, ByVal pCreatePO As Boolean, ByVal pAutoReleasePO As Boolean, ByVal pAllocateStock As Boolean) As DataSet

        Dim objDB As New Database("p_obj_contractnesting_allocate_and_order", ConnectString, True)

        objDB.Add("@UserName", UserName)
        objDB.Add("@id", pID)
        ' pNestResultAllocation must not be Nothing. Its tables are sent whole as XML, so table
        ' and column names must match the ones listed above.
        objDB.Add("@XML", pNestResultAllocation.GetXml)
        ' CInt(True) is -1 in Visual Basic, so Math.Abs turns each flag into 1 or 0 for the
        ' procedure.
        objDB.Add("@CreatePO", Math.Abs(CInt(pCreatePO)))
        objDB.Add("@AutoReleasePO", Math.Abs(CInt(pAutoReleasePO)))
        objDB.Add("@AllocateStock", Math.Abs(CInt(pAllocateStock)))

        Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

    End Function
    '***************************************************************************
    'WARNING: THIS FUNCTION HAS BEEN DEPRECATED BY GetDetailedWizard BELOW
    '***************************************************************************
    Public Function GetDetailedWizard_Old(ByVal pDataset As DataSet, ByVal pContractID As Integer _
                                            , ByVal pShowStock As Boolean _
                                            , ByVal pGetSupplier As Boolean _
                                            , ByVal pGetMills As Boolean _
                                            , ByVal pGetCutToLenght As Boolean _
                                            , ByVal pGetContactStock As Boolean _
                                            , ByVal pMatchMarks As Boolean _
                                            , ByVal pBatchID As Integer _
                                            ) As DataSet
        Dim objDB As New Database("p_obj_contractnesting_getdetailedwizard", ConnectString, True)
        Dim objDataSet As DataSet

        objDB.Add("@UserName", UserName)
        objDB.Add("@XML", pDataset.GetXml)
        objDB.Add("@ContractID", pContractID)
        objDB.Add("@ShowStock", Math.Abs(CInt(pShowStock)))
        objDB.Add("@GetSupplier", Math.Abs(CInt(pGetSupplier)))
        objDB.Add("@GetMills", Math.Abs(CInt(pGetMills)))
        objDB.Add("@GetCutToLenght", Math.Abs(CInt(pGetCutToLenght)))
        objDB.Add("GetContactStock", Math.Abs(CInt(pGetContactStock)))
        objDB.Add("MatchMarks", Math.Abs(CInt(pMatchMarks)))
        ' A batch ID of 0 means no batch, and then the parameter is left out entirely.
        If pBatchID <> 0 Then objDB.Add("@BatchID", pBatchID)

        objDataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        ' Result sets are named by position, so the procedure's output order must stay in step.
        ' Fewer than eight sets makes this throw.
        objDataSet.Tables(0).TableName = "MarkItems"
        objDataSet.Tables(1).TableName = "Items"
        objDataSet.Tables(2).TableName = "ItemSuppliers"
        objDataSet.Tables(3).TableName = "ItemLengths"
        objDataSet.Tables(4).TableName = "PrelimMarks"
        objDataSet.Tables(5).TableName = "PurchaseOrders"
        objDataSet.Tables(6).TableName = "Currency"
        objDataSet.Tables(7).TableName = "Price Unit"
        ' The ninth set is optional and is only named when it is returned.
        If objDataSet.Tables.Count > 8 Then
            objDataSet.Tables(8).TableName = "Cutting Plans"
        End If

        Return objDataSet

    End Function

    Public Function GetDetailedWizard(ByVal SourceItems As DataSet, ByVal ContractID As Integer _
                                            , ByVal BatchID As Integer _
                                            , ByVal MaterialSource As Short _
                                            , ByVal PrelimAllocations As Short _
                                            , ByVal UseFreeInventory As Boolean _
                                            , ByVal UseFreePurchaseOrders As Boolean _
                                            , ByVal UseSuppliers As Boolean _
                                            , ByVal IncludeCAM As Boolean _
                                            , ByVal Facilities As DataTable _
                                            , ByVal POFacilityID As Short _
                                            , ByVal InventoryLookup As String _
                                            , ByVal MillMinLength As Double _
                                            , ByVal MillMaxLength As Double _
                                            , ByVal MillLengthIncrement As Double _
                                            , ByVal ProductionWorkstationID As Short _
                                            ) As DataSet
        Dim InventoryLocations As New DataSet
        Dim Facilities_ds As New DataSet

        ' copy the facilities table from TechView into a dataset
        Facilities_ds.Tables.Add(Facilities.Copy)
        ' The copy is needed because a DataTable can belong to only one DataSet. Renaming the copy
        ' leaves the caller's table untouched and puts each row under a Facilities element in the
        ' XML.
        Facilities_ds.Tables(0).TableName = "Facilities"

        ' create an InventoryLocations dataset for stored procedure
        InventoryLocations.Tables.Add("InventoryLocations")
        ' The column name becomes the element name the procedure reads from the XML.
        InventoryLocations.Tables("InventoryLocations").Columns.Add("InventoryLocationID", GetType(Integer))

        ' InventoryLookup holds a comma-delimited list of Inventory Location IDs to be used for calculating inventory
        Dim Id As String
        Dim NewRow As DataRow

        ' Every entry must parse as an integer. An empty InventoryLookup, or an empty entry as in
        ' "1,,2", makes CInt throw.
        For Each Id In InventoryLookup.Split(","c)

            NewRow = InventoryLocations.Tables("InventoryLocations").NewRow()
            NewRow("InventoryLocationID") = CInt(Id)
            InventoryLocations.Tables("InventoryLocations").Rows.Add(NewRow)

        Next Id

        ' call stored proc with parameters
        Dim objDB As New Database("p_obj_contractnesting_getdetailedwizard", ConnectString, True)
        Dim objDataSet As DataSet

        objDB.Add("@UserName", UserName)
        objDB.Add("@ContractID", ContractID)
        objDB.Add("@BatchID", BatchID)
        ' When UseSuppliers is False, MaterialSource is ignored and 4 is sent instead.
        objDB.Add("@MaterialSource", IIf(UseSuppliers = False, 4, MaterialSource))
        objDB.Add("@PrelimAllocations", PrelimAllocations)
        objDB.Add("@UseFreeInventory", UseFreeInventory)
        objDB.Add("@UseFreePurchaseOrders", UseFreePurchaseOrders)
        objDB.Add("@XML", SourceItems.GetXml)
        objDB.Add("@IncludeCAM", IncludeCAM)
        objDB.Add("@Facilities", Facilities_ds.GetXml)
        objDB.Add("@POFacilityID", POFacilityID)
        objDB.Add("@InventoryLocations", InventoryLocations.GetXml)
        objDB.Add("@MillMinLength", MillMinLength)
        objDB.Add("@MillMaxLength", MillMaxLength)
        objDB.Add("@MillLengthIncrement", MillLengthIncrement)
        objDB.Add("@ProductionWorkstationID", ProductionWorkstationID)

        objDataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        ' The same positional naming applies here: the first five sets are required, and any
        ' shortfall throws.
        objDataSet.Tables(0).TableName = "RequiredItems"
        objDataSet.Tables(1).TableName = "ItemSource"
        objDataSet.Tables(2).TableName = "ItemLengths"
        objDataSet.Tables(3).TableName = "PurchaseOrders"
        objDataSet.Tables(4).TableName = "SourceItems"

        ' The mapping tables are optional, so callers must check that they exist before using
        ' them.
        If objDataSet.Tables.Count >= 6 Then objDataSet.Tables(5).TableName = "PrelimMapping"
        If objDataSet.Tables.Count >= 7 Then objDataSet.Tables(6).TableName = "LengthsMapping"

        Return objDataSet

    End Function

End Class
End Namespace
