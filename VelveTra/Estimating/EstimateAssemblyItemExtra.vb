' Configures the estimate assembly item extra business object and adds no methods of its own. The
' constructor sets the data and metadata table aliases and the search alias. It also sets the
' insert, update, delete, search, get-by-ID, import, export and delete-by-ID procedure names.
Imports VelveTra.Base
Namespace Estimating
Public Class EstimateAssemblyItemExtra
	Inherits BaseBusinessObject

	Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateAssemblyItemExtra"
		TableAlias2 = "EstimateAssemblyItemExtra_Meta"

		TableAliasSearch = "EstimateAssemblyItemExtra"


		StoredProcInsert = "p_obj_EstimateAssemblyItemExtra_insert"

		StoredProcUpdate = "p_obj_EstimateAssemblyItemExtra_update"

		StoredProcDelete = "p_obj_EstimateAssemblyItemExtra_delete"

		StoredProcSearch = "p_obj_EstimateAssemblyItemExtra_search"

		StoredProcGetByID = "p_obj_EstimateAssemblyItemExtra_getbyid"

		StoredProcImport = "p_obj_EstimateAssemblyItemExtra_import"

		StoredProcExport = "p_obj_EstimateAssemblyItemExtra_export"

		StoredProcDeleteByID = "p_obj_EstimateAssemblyItemExtra_deletebyid"

	End Sub

End Class
End Namespace
