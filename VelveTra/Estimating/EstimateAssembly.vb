' Provides the estimate assembly business object. The constructor sets four table aliases, the
' search alias and eight stored procedure names, including import and export. The remaining
' methods each run one more stored procedure with the current UserName: fetching the assembly's
' items, saving a copy from a dataset's XML, and removing items by facility.
Imports VelveTra.Base
Namespace Estimating
Public Class EstimateAssembly
	Inherits BaseBusinessObject


	Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateAssembly"
		TableAlias2 = "EstimateAssembly_Meta"
		TableAlias3 = "EstimateAssemblyItem"
		TableAlias4 = "EstimateAssemblyItem_Meta"


		TableAliasSearch = "EstimateAssembly"


		StoredProcInsert = "p_obj_EstimateAssembly_insert"

		StoredProcUpdate = "p_obj_EstimateAssembly_update"

		StoredProcDelete = "p_obj_EstimateAssembly_delete"

		StoredProcSearch = "p_obj_EstimateAssembly_search"

		StoredProcGetByID = "p_obj_EstimateAssembly_getbyid"

		StoredProcImport = "p_obj_EstimateAssembly_import"

		StoredProcExport = "p_obj_EstimateAssembly_export"

		StoredProcDeleteByID = "p_obj_EstimateAssembly_deletebyid"

	End Sub

	''' <summary>
	''' The Short ID is widened with CInt before it is sent, so only IDs up to 32767 can be passed.
	''' The first table is renamed EstimateAssemblyItem, matching TableAlias3, only when some table
	''' came back, so an empty result is returned without error.
	''' </summary>
	Function GetEstimateAssemblyItems(ByVal pintEstimateAssemblyID As Short) As DataSet

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		tDatabase = New Support.Database("p_obj_estimateassembly_get_estimateassemblyitems", ConnectString)
		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", CInt(pintEstimateAssemblyID))

		tobjDataSet = tDatabase.Execute
		If tobjDataSet.Tables.Count <> 0 Then
			tobjDataSet.Tables(0).TableName = "EstimateAssemblyItem"
		End If

		Return tobjDataSet

	End Function

	''' <summary>
	''' Sends the whole dataset as one XML string and returns the procedure's scalar as Integer.
	''' </summary>
	Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer

		Dim oDatabase As Support.Database

		oDatabase = New Support.Database("p_obj_estimateassembly_save_as_new", ConnectString)
		oDatabase.Add("@username", UserName)
		oDatabase.Add("@XML", pobjDataSet.GetXml)

		Return oDatabase.Execute(Support.Database.ResultType.Scalar)

	End Function

	Public Sub RemoveItemsByFacility(ByVal EstimateAssemblyID As Integer, ByVal FacilityID As Integer)
		Dim oDatabase As Support.Database = New Support.Database("p_obj_estimateassembly_remove_items_by_facility", ConnectString)
		oDatabase.Add("@username", UserName)
		oDatabase.Add("@ID", EstimateAssemblyID)
		oDatabase.Add("@FacilityID", FacilityID)
		Dim oReturnSet As DataSet = oDatabase.Execute
	End Sub


End Class
End Namespace
