' Configures the employee object for its inherited base by naming the employee, hourly rate and
' process tables with their meta tables and the procedures for insert, update, delete,
' delete-by-ID, search, get-by-ID, export and import, adding no methods of its own.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Production
Public Class Employee
    Inherits BaseBusinessObject
#Region " Methods "

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "Employee"
        TableAlias2 = "Employee_Meta"
        TableAlias3 = "EmployeeHourlyRate"
        TableAlias4 = "EmployeeHourlyRate_Meta"

        TableAliasSearch = "Employee"

        TableAlias5 = "EmployeeProcess"
        TableAlias6 = "EmployeeProcess_Meta"

        StoredProcInsert = "p_obj_employee_insert"
        StoredProcUpdate = "p_obj_employee_update"
        StoredProcDelete = "p_obj_employee_delete"

        StoredProcSearch = "p_obj_employee_search"
        StoredProcGetByID = "p_obj_employee_getbyid"

        StoredProcExport = "p_obj_employee_export"
        StoredProcImport = "p_obj_employee_import"
        StoredProcDeleteByID = "p_obj_employee_deletebyid"

    End Sub

#End Region
End Class
End Namespace
