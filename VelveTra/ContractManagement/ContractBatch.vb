' Contract batch business object that only configures the shared base class. It names the update
' and getbyid procedures and leaves insert, delete, search, deletebyid and the third and fourth
' table aliases empty.
Imports VelveTra.Support

Namespace ContractManagement

	Public Class ContractBatch
		Inherits VelveTra.Base.BaseBusinessObject

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)

			TableAlias1 = "ContractBatch"
			TableAlias2 = "ContractBatch_Meta"
			TableAlias3 = ""
			TableAlias4 = ""
			TableAliasSearch = "ContractBatch"

			StoredProcInsert = ""
			StoredProcUpdate = "p_obj_contract_batch_update"
			StoredProcDelete = ""
			StoredProcSearch = ""
			StoredProcGetByID = "p_obj_contract_batch_getbyid"
			StoredProcDeleteByID = ""

		End Sub

	End Class

End Namespace
