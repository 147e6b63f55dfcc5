' Handles production cutting transactions on top of the base business object, which it configures
' with seven table aliases and a full set of cutting procedures. It adds calls to search workshop
' inventory, fetch marks and cut plans, and add or delete cut, mark and inventory lines. GetByID
' extends the base result with a welded-bar relation. The user-field overrides point TableAlias1
' at InventoryTransfer around each base call and then set it back to ItemInventoryProduction,
' which every other call uses.
Namespace Production
	
	Public Class ProductionCutting
		Inherits Base.BaseBusinessObject


		''' <summary>
		''' Seven aliases are set, pairing each inventory table with its _Meta table plus the
		''' welded-bar components table. Every procedure slot, including delete-by-ID, names a
		''' cutting procedure.
		''' </summary>
		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)

			TableAlias1 = "ItemInventoryProduction"
			TableAlias2 = "ItemInventoryProduction_Meta"
			TableAlias3 = "ItemInventoryOut"
			TableAlias4 = "ItemInventoryOut_Meta"
			TableAlias5 = "ItemInventoryIn"
			TableAlias6 = "ItemInventoryIn_Meta"
			TableAlias7 = "ItemInventory_WeldedBarComponents"


			TableAliasSearch = "ItemInventoryTransfer"

			StoredProcInsert = "p_obj_Production_Cutting_insert"
			StoredProcUpdate = "p_obj_Production_Cutting_update"
			StoredProcDelete = "p_obj_Production_Cutting_delete"
			StoredProcSearch = "p_obj_Production_Cutting_search"
			StoredProcGetByID = "p_obj_Production_Cutting_getbyid"
			StoredProcDeleteByID = "p_obj_Production_Cutting_deletebyid"

		End Sub

		''' <summary>
		''' Adds the WeldedBar relation from ItemInventoryOut.TransactionLineID to
		''' ItemInventory_WeldedBarComponents.WeldedBarTransActionLineID. This overload creates
		''' constraints, so Add throws unless the TransactionLineID values are unique and each
		''' non-null WeldedBarTransActionLineID matches an out line.
		''' </summary>
		Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As System.Data.DataSet
			Dim dsDataSet As DataSet
			dsDataSet = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)
			dsDataSet.Relations.Add("WeldedBar", dsDataSet.Tables("ItemInventoryOut").Columns("TransactionLineID"), dsDataSet.Tables("ItemInventory_WeldedBarComponents").Columns("WeldedBarTransActionLineID"))
			Return dsDataSet
		End Function


		''' <summary>
		''' Returns the cuts for one reservation and item, under the procedure's default table
		''' names.
		''' </summary>
		Public Function GetItemCuts(ByVal pintReservationID As Integer, ByVal pintItemID As Integer) As DataSet

			Dim objDB As New Support.Database("p_obj_ItemReservation_Getcuts", ConnectString, True)

			objDB.Add("@ItemReservationID", pintReservationID)
			objDB.Add("@ItemID", pintItemID)

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

		End Function

		Public Enum enuItemsToInclude
			Both = 1
			Free = 2
			ThisContract = 3
		End Enum

		''' <summary>
		''' A rows value of 0 is replaced with 1000, so 0 is never sent; any other value is passed
		''' through unchanged.
		''' </summary>
		Public Function SearchInventory(ByVal rows As Integer, ByVal pintItemId As Integer, ByVal pintsectiontypeid As Integer, ByVal pstrsectionsize As String, ByVal pintLocationID As Integer, ByVal pstrYardRef As String, ByVal pContractID As Integer, ByVal pPhaseID As Integer, ByVal SearchOption As enuItemsToInclude, Optional ByVal pFacilityID As Integer = 0) As DataSet
			If rows = 0 Then rows = 1000

			Dim objDB As New Support.Database("p_obj_production_cutting_inventory_search", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@rows", rows)
			objDB.Add("@id", pintItemId)
			' The parameters are positional and differ from the argument order: @p1 location, @p2
			' yard reference, @p3 section type, @p4 section size, @p5 contract, @p6 phase, @p7 the
			' enuItemsToInclude value, and @p8 facility, added only when it is non-zero.
			objDB.Add("@p1", pintLocationID)
			objDB.Add("@p2", pstrYardRef)
			objDB.Add("@p3", pintsectiontypeid)
			objDB.Add("@p4", pstrsectionsize)
			objDB.Add("@p5", pContractID)
			objDB.Add("@p6", pPhaseID)
			objDB.Add("@p7", SearchOption)


			If pFacilityID <> 0 Then objDB.Add("@p8", pFacilityID)

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)


			' DataSetName becomes the root element name whenever this dataset is written with
			' GetXml or WriteXml.
			dsReturn.DataSetName = "WorkShopInventory"

			Return dsReturn
		End Function

		Public Function GetComponentMarks(ByVal pintItemId As Integer, ByVal pintReservationID As Integer, ByVal pintcontractID As Integer, ByVal pintphaseID As Integer) As DataSet

			Dim objDB As New Support.Database("p_obj_production_cutting_getmarksforcut", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@ItemID", pintItemId)
			objDB.Add("@ContractID", pintcontractID)
			objDB.Add("@PhaseID", pintphaseID)

			Dim dsReturn As DataSet = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)


			' Uses the same DataSetName as SearchInventory's result, so both write XML under the
			' same root element.
			dsReturn.DataSetName = "WorkShopInventory"

			Return dsReturn

		End Function


		''' <summary>
		''' FacilityID is added only when it is non-zero, so the default of 0 leaves the parameter
		''' out of the call.
		''' </summary>
		Public Function GetBatchCutPlans(ByVal pintcontractID As Integer, ByVal pintPhaseID As Integer, ByVal pintBatchID As Integer, ByVal pintLotID As Integer, Optional ByVal pintFacilityID As Integer = 0) As DataSet

			Dim objDB As New Support.Database("p_obj_production_cutting_getbatchcutplan", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@ContractID", pintcontractID)
			objDB.Add("@PhaseID", pintPhaseID)
			objDB.Add("@BatchID", pintBatchID)
			objDB.Add("@LotID", pintLotID)

			If pintFacilityID <> 0 Then objDB.Add("@FacilityID", pintFacilityID)

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
		End Function

		''' <summary>
		''' Fetches the not-for-procurement plans for one contract, phase and lot, under the
		''' procedure's default table names.
		''' </summary>
		Public Function GetNotForProcurementPlans(ByVal pintcontractID As Integer, ByVal pintPhaseID As Integer, ByVal pintLotID As Integer) As DataSet

			Dim objDB As New Support.Database("p_obj_production_cutting_getnotforprocurementplan", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@ContractID", pintcontractID)
			objDB.Add("@PhaseID", pintPhaseID)
			objDB.Add("@LotID", pintLotID)

			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
		End Function


		''' <summary>
		''' Sends the allocation rows as XML together with the transaction ID. The result is
		''' discarded, pallocationdataset is not changed here, and any failure from Execute reaches
		''' the caller.
		''' </summary>
		Public Sub GetCuttingPlanInventory(ByVal TransID As Integer, ByRef pallocationdataset As DataSet)

			Dim objDB As New Support.Database("p_obj_production_cutting_cuttingplan_add", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@TransactionID", TransID)
			objDB.Add("@XML", pallocationdataset.GetXml)

			Try
				objDB.Execute(Support.Database.ResultType.DataSet, False, True)
			Catch ex As Exception
				Throw ex
			End Try

		End Sub

		''' <summary>
		''' Deletes one cutting transaction line by its ID; no result is returned.
		''' </summary>
		Public Sub Deleteline(ByVal TransactionLineID As Integer)

			Dim objDB As New Support.Database("p_obj_production_cutting_line_delete", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@id", TransactionLineID)

			objDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Sub


		''' <summary>
		''' Adds a cut line of the given line type against the transaction line.
		''' </summary>
		Public Sub AddCutline(ByVal pintTransactionLineID As Integer, ByVal pintLineType As Integer)

			Dim objDB As New Support.Database("p_obj_production_cutting_line_add", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@id", pintTransactionLineID)
			objDB.Add("@LineType", pintLineType)

			objDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Sub

		''' <summary>
		''' Adds a mark item with its quantity to the given transaction line.
		''' </summary>
		Public Sub AddMarkline(ByVal pintTransactionLineID As Integer, ByVal pintContractMarkPhaseLotItemID As Integer, ByVal pdblQuantity As Double)

			Dim objDB As New Support.Database("p_obj_production_cutting_markitem_add", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@id", pintTransactionLineID)
			objDB.Add("@ContractMarkPhaseLotItemID", pintContractMarkPhaseLotItemID)
			objDB.Add("@Quantity", pdblQuantity)
			objDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Sub


		Public Sub AddInventoryline(ByVal PintHeaderID As Integer, ByVal pintItemInventoryID As Integer, ByVal pdblQuantity As Double)

			Dim objDB As New Support.Database("p_obj_production_cutting_inventory_add", ConnectString, True)

			objDB.Add("@username", UserName)
			objDB.Add("@id", pintItemInventoryID)
			objDB.Add("@TransactionID", PintHeaderID)
			objDB.Add("@Quantity", pdblQuantity)
			objDB.Execute(Support.Database.ResultType.DataSet, False, True)


		End Sub


		''' <summary>
		''' Returns the inventory held against one completed contract listing, under the procedure's
		''' default table names.
		''' </summary>
		Public Function GetCompletedContractListingInventory(ByVal pintContractListingID As Integer) As DataSet


			Dim objDB As New Support.Database("p_obj_production_cutting_completed_contract_inventory", ConnectString, True)
			objDB.Add("@username", UserName)
			objDB.Add("@id", pintContractListingID)
			Return CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

		End Function


		Public Overrides ReadOnly Property GetBusinessObjectName() As String
			Get
				Return "ProductionCutting"
			End Get
		End Property

		''' <summary>
		''' Sets TableAlias1 to InventoryTransfer for the base call and restores
		''' ItemInventoryProduction afterwards, so the user fields are read under the transfer
		''' alias. The three overrides below follow the same pattern.
		''' </summary>
		Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet

			TableAlias1 = "InventoryTransfer"

			GetUserFieldData = MyBase.GetUserFieldData(pIntID)
			TableAlias1 = "ItemInventoryProduction"

		End Function

		Public Overrides Function GetUserFields() As DataSet

			TableAlias1 = "InventoryTransfer"
			GetUserFields = MyBase.GetUserFields()
			TableAlias1 = "ItemInventoryProduction"


		End Function

		Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)

			TableAlias1 = "InventoryTransfer"
			MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
			TableAlias1 = "ItemInventoryProduction"


		End Sub

		Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)

			TableAlias1 = "InventoryTransfer"

			MyBase.UpdateUserFields(objDataSet)

			TableAlias1 = "ItemInventoryProduction"

		End Sub
	End Class

End Namespace
