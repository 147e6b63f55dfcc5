' Reads and saves an employee's weekly timesheet and reads the employee's hourly rates, alongside
' the inherited search, get-by-ID and update set up in the constructor. The timesheet read and
' save both key on employee and start date, so they address the same week. The save sends the
' DataSet as XML.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Production
Public Class EmployeeTimesheet
    Inherits BaseBusinessObject
#Region " Methods "
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "EmployeeTimesheet"
        TableAlias2 = "EmployeeTimesheet_Meta"
        TableAlias3 = ""
        TableAlias4 = ""

        TableAliasSearch = "EmployeeTimesheet"
        StoredProcUpdate = "p_obj_production_employee_timesheet_update"
        StoredProcSearch = "p_obj_production_employee_timesheet_search"
        StoredProcGetByID = "p_obj_production_employee_timesheet_getbyid"

        StoredProcExport = ""
        StoredProcImport = ""
        StoredProcDeleteByID = ""

    End Sub

    Public Function GetEmployeeTimeSheet(ByVal pintEmployeeID As Integer, ByVal pdteStartDate As Date) As DataSet

        Dim objDatabase As New Database("p_obj_production_employee_timesheet_getbyid", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@EmployeeID", pintEmployeeID)
            .Add("@StartDate", pdteStartDate)
        End With

        ' Return information to Presentation Layer.
        GetEmployeeTimeSheet = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        GetEmployeeTimeSheet.Tables(0).TableName = "WeeklyTimesheet"
        GetEmployeeTimeSheet.Tables(1).TableName = "TotalTime"

    End Function
    Public Sub UpdateEmployeeTimeSheet(ByVal pobjDS As DataSet, ByVal pintEmployeeID As Integer, ByVal pdteStartDate As Date)

        Dim objDatabase As New Database("p_obj_production_employee_timesheet_update", ConnectString, True)

        With objDatabase
            .Add("@username", UserName)
            .Add("@EmployeeID", pintEmployeeID)
            .Add("@StartDate", pdteStartDate)
            ' The XML element names follow the DataSet's table names; for example, a set from
            ' GetEmployeeTimeSheet sends WeeklyTimesheet elements.
            .Add("@XML", pobjDS.GetXml)
            .Execute(Database.ResultType.Scalar, False, True)
        End With
    End Sub
    Public Function GetEmployeeHourlyRates(ByVal pintEmployeeID As Integer) As DataSet

        Dim objDatabase As New Database("p_obj_lookup_get_extended", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            ' The shared lookup procedure picks the hourly rate list by this name and receives the
            ' employee as its first parameter.
            .Add("@lookup_name", "EMPLOYEEHOURLYRATE")
            .Add("@p1", pintEmployeeID)
        End With

        ' Return information to Presentation Layer.
        GetEmployeeHourlyRates = objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function
#End Region
End Class
End Namespace
