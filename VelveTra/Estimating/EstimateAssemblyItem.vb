' Handles estimate assembly items. The constructor fills the aliases and stored procedure names.
' Other methods fetch usages, usage processes, extras and fittings, or save a copy from XML. Usage
' lookups return a single DataTable, while extras and fittings return two-table DataSets named
' after the item extra and item fitting tables.
Imports VelveTra.Base
Namespace Estimating
Public Class EstimateAssemblyItem
	Inherits BaseBusinessObject


	Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateAssemblyItem"
		TableAlias2 = "EstimateAssemblyItem_Meta"
		TableAlias3 = "EstimateAssemblyItemUsageProcess"
		TableAlias4 = "EstimateAssemblyItemUsageProcess_Meta"


		TableAliasSearch = "EstimateAssemblyItem"


		StoredProcInsert = "p_obj_EstimateAssemblyItem_insert"

		StoredProcUpdate = "p_obj_EstimateAssemblyItem_update"

		StoredProcDelete = "p_obj_EstimateAssemblyItem_delete"

		StoredProcSearch = "p_obj_EstimateAssemblyItem_search"

		StoredProcGetByID = "p_obj_EstimateAssemblyItem_getbyid"

		StoredProcImport = "p_obj_EstimateAssemblyItem_import"

		StoredProcExport = "p_obj_EstimateAssemblyItem_export"

		StoredProcDeleteByID = "p_obj_EstimateAssemblyItem_deletebyid"

	End Sub

	''' <summary>
	''' Returns the table only when the procedure yields exactly one table; none or several give
	''' Nothing. FacilityID is 1 when omitted.
	''' </summary>
	Function GetItemUsages(ByVal pintItemID As Integer, Optional FacilityID As Integer = 1) As DataTable

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_itemlisting_getitemusages", ConnectString)
		tDatabase.Add("@username", UserName)
		tDatabase.Add("@ItemID", pintItemID)
		tDatabase.Add("@FacilityID", FacilityID)


		tobjDataSet = tDatabase.Execute

		If tobjDataSet.Tables.Count = 1 Then Return tobjDataSet.Tables(0)
		Return Nothing

	End Function

	''' <summary>
	''' Sends the usage and item IDs with the length and width as doubles, and applies the same
	''' exactly-one-table rule as GetItemUsages.
	''' </summary>
	Function GetItemUsageProcesses(ByVal pintItemUsageID As Integer, _
		ByVal pintItemID As Integer, ByVal pdblLength As Double, ByVal pdblWidth As Double) As DataTable

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_itemlisting_getusageprocesses", ConnectString)
		tDatabase.Add("@username", UserName)
		tDatabase.Add("@ItemUsageID", pintItemUsageID)
		tDatabase.Add("@ItemID", pintItemID)
		tDatabase.Add("@Length", pdblLength)
		tDatabase.Add("@Width", pdblWidth)

		tobjDataSet = tDatabase.Execute

		If tobjDataSet.Tables.Count = 1 Then Return tobjDataSet.Tables(0)
		Return Nothing

	End Function


	''' <summary>
	''' Returns Nothing when StoredProcGetByID is empty; the constructor sets it, so that happens
	''' only if it is cleared later. Otherwise the result must hold at least two tables, named
	''' EstimateAssemblyItemExtra and EstimateAssemblyItemExtra_Meta. The dataset name is
	''' TableAlias1 plus Object, giving EstimateAssemblyItemObject.
	''' </summary>
	Overridable Function GetExtras(ByVal pintEstimateAssemblyItemID As Integer) As DataSet

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		If StoredProcGetByID = "" Then Return Nothing

		tDatabase = New Support.Database("p_obj_estimateassemblyitem_get_extras", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", pintEstimateAssemblyItemID)

		tobjDataSet = tDatabase.Execute

		tobjDataSet.DataSetName = TableAlias1 & "Object"
		tobjDataSet.Tables(0).TableName = "EstimateAssemblyItemExtra"
		tobjDataSet.Tables(1).TableName = "EstimateAssemblyItemExtra_Meta"

		Return tobjDataSet

	End Function

	''' <summary>
	''' Mirrors GetExtras with the fittings procedure. It names tables 0 and 1
	''' EstimateAssemblyItemFitting and EstimateAssemblyItemFitting_Meta, matching the aliases set
	''' in EstimateAssemblyItemFitting.
	''' </summary>
	Overridable Function GetFittings(ByVal pintEstimateAssemblyItemID As Integer) As DataSet

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		If StoredProcGetByID = "" Then Return Nothing

		tDatabase = New Support.Database("p_obj_estimateassemblyitem_get_fittings", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", pintEstimateAssemblyItemID)

		tobjDataSet = tDatabase.Execute

		tobjDataSet.DataSetName = TableAlias1 & "Object"
		tobjDataSet.Tables(0).TableName = "EstimateAssemblyItemFitting"
		tobjDataSet.Tables(1).TableName = "EstimateAssemblyItemFitting_Meta"

		Return tobjDataSet

	End Function

	''' <summary>
	''' Sends the dataset as XML and returns the procedure's scalar as Integer.
	''' </summary>
	Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer

		Dim oDatabase As Support.Database

		oDatabase = New Support.Database("p_obj_estimateassemblyitem_save_as_new", ConnectString)
		oDatabase.Add("@username", UserName)
		oDatabase.Add("@XML", pobjDataSet.GetXml)

		Return oDatabase.Execute(Support.Database.ResultType.Scalar)

	End Function
End Class
End Namespace
