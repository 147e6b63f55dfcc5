' Sets up a business object for a user's recently used items. Only the get-by-ID stored procedure
' is named, and the other procedures are left empty.
Namespace SystemSettings

	Public Class UserRecentlyUsed
		Inherits Base.BaseBusinessObject

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)
			Me.TableAlias1 = "UserRecentlyUsed"
			Me.StoredProcInsert = ""
			Me.StoredProcUpdate = ""
			Me.StoredProcDelete = ""
			Me.StoredProcSearch = ""
			Me.StoredProcGetByID = "p_obj_userrecentlyused_getbyid"

		End Sub

	End Class

End Namespace
