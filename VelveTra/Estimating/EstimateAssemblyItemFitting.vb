' Configures the estimate assembly item fitting business object with fitting and fitting process
' aliases and its stored procedure names. It adds two calls: one attaches a fitting group with a
' quantity to an assembly item, and one saves a copy from a dataset's XML. Both read the
' procedure's scalar result.
Imports VelveTra.Base
Namespace Estimating
Public Class EstimateAssemblyItemFitting
	Inherits BaseBusinessObject

	Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateAssemblyItemFitting"
		TableAlias2 = "EstimateAssemblyItemFitting_Meta"
		TableAlias3 = "EstimateAssemblyItemFittingProcess"
		TableAlias4 = "EstimateAssemblyItemFittingProcess_Meta"

		TableAliasSearch = "EstimateAssemblyItemFitting"


		StoredProcInsert = "p_obj_EstimateAssemblyItemFitting_insert"

		StoredProcUpdate = "p_obj_EstimateAssemblyItemFitting_update"

		StoredProcDelete = "p_obj_EstimateAssemblyItemFitting_delete"

		StoredProcSearch = "p_obj_EstimateAssemblyItemFitting_search"

		StoredProcGetByID = "p_obj_EstimateAssemblyItemFitting_getbyid"

		StoredProcImport = "p_obj_EstimateAssemblyItemFitting_import"

		StoredProcExport = "p_obj_EstimateAssemblyItemFitting_export"

		StoredProcDeleteByID = "p_obj_EstimateAssemblyItemFitting_deletebyid"

	End Sub

	''' <summary>
	''' The scalar is converted to Boolean, where 0 gives False and any other integer gives True;
	''' for example, 1 and 3 both give True.
	''' </summary>
	Function AddFittingGroup(ByVal pintEstimateAssemblyItemID As Integer, ByVal pintFittingGroupID As Integer, ByVal pintQuantity As Integer) As Boolean

		Dim tDatabase As Support.Database
		Dim tintReturn As Integer

		tDatabase = New Support.Database("p_obj_estimateassemblyitemfittinggroup_insert", ConnectString)
		tDatabase.Add("@username", UserName)
		tDatabase.Add("@EstimateAssemblyItemID", pintEstimateAssemblyItemID)
		tDatabase.Add("@FittingGroupID", pintFittingGroupID)
		tDatabase.Add("@Quantity", pintQuantity)

		tintReturn = tDatabase.Execute(Support.Database.ResultType.Scalar)

		Return Convert.ToBoolean(tintReturn)


	End Function

	Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer

		Dim oDatabase As Support.Database

		oDatabase = New Support.Database("p_obj_estimateassemblyitemfitting_save_as_new", ConnectString)
		oDatabase.Add("@username", UserName)
		oDatabase.Add("@XML", pobjDataSet.GetXml)

		Return oDatabase.Execute(Support.Database.ResultType.Scalar)

	End Function

End Class
End Namespace
