' Configures the grade business object with the grade and grade cross-reference tables and their
' meta tables, and names a stored procedure for each operation on the inherited base object; it
' adds no behaviour of its own.
Namespace Item
	Public Class Grade
		Inherits VelveTra.Base.BaseBusinessObject

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)
            TableAlias1 = "Grade"
            TableAlias2 = "Grade_Meta"
            TableAlias3 = "GradeCrossReference"
            TableAlias4 = "GradeCrossReference_Meta"
            TableAliasSearch = "Grade"
            StoredProcInsert = "p_obj_Grade_insert"
            StoredProcUpdate = "p_obj_Grade_update"
            StoredProcDelete = "p_obj_Grade_delete"
            StoredProcSearch = "p_obj_Grade_search"
            StoredProcGetByID = "p_obj_Grade_getbyid"
            StoredProcDeleteByID = "p_obj_grade_deletebyid"
            StoredProcImport = "p_obj_grade_import"
            StoredProcExport = "p_obj_grade_export"

		End Sub
	End Class
End Namespace
