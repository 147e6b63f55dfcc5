' Item reservation business object that only configures the shared base class. It names the
' insert, update and getbyid procedures and leaves delete, search and the search alias empty.
Imports VelveTra.Support


Namespace ContractManagement

	Public Class Allocation
		Inherits Base.BaseBusinessObject

		''' <summary>
		''' Reservation kinds numbered 0 to 2; nothing in this class reads them.
		''' </summary>
		Enum enuReservationtype
			Manual = 0
			Prelim = 1
			Detail = 2
		End Enum

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)

			TableAlias1 = "Allocation"
			TableAlias2 = "Allocation_Meta"
			TableAliasSearch = ""

			StoredProcInsert = "p_obj_ItemReservation_insert"
			StoredProcUpdate = "p_obj_itemreservation_update"
			StoredProcDelete = ""
			StoredProcSearch = ""
			StoredProcGetByID = "p_obj_ItemReservation_getbyid"

		End Sub

	End Class

End Namespace
