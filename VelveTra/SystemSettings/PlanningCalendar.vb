' Manages planning calendars through stored procedures. Each calendar belongs to a facility, an
' employee or a production workstation, and has base calendar, work week, time period, working
' time and exception tables. The public per-owner methods are thin wrappers that pass one owner ID
' to three private helpers, which send only IDs above zero. The inherited generic Search and
' Insert, and the user-field, restriction, where-used and permission members, throw
' NotSupportedException, so callers must use the owner-specific methods. Writes send the dataset's
' XML after StripMetadata, and reads rename the returned tables by position.
Namespace SystemSettings
Public Class PlanningCalendar
    Inherits Base.BaseBusinessObject

    ''' <summary>
    ''' The alias order matters, because the read methods below name returned tables from
    ''' TableAlias1 to TableAlias6 by position. A delete-by-ID procedure is set here, and no export
    ''' or import procedure.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "PlanningCalendar"
        TableAlias2 = "PlanningCalendarBase"
        TableAlias3 = "PlanningWorkWeek"
        TableAlias4 = "PlanningTimePeriod"
        TableAlias5 = "PlanningWorkingTime"
        TableAlias6 = "PlanningException"
        TableAliasSearch = "PlanningCalendar"
        StoredProcSearch = "p_obj_planningcalendar_search"
        StoredProcGetByID = "p_obj_planningcalendar_getbyid"
        StoredProcInsert = "p_obj_planningcalendar_insert"
        StoredProcUpdate = "p_obj_planningcalendar_update"
        StoredProcDeleteByID = "p_obj_planningcalendar_deletebyid"
    End Sub

    Public Function GetFacilityWorkingTime(ByVal FacilityID As Integer, ByVal FromDate As Date, ByVal ToDate As Date, Optional ByVal CalendarID As Integer = -1) As DataSet
        Return GetEffectiveCalendar(FromDate, ToDate, FacilityID, CalendarID)
    End Function

    ''' <summary>
    ''' Params is padded and read by CalendarSearch, so a short or empty array still works.
    ''' </summary>
    Public Function FacilityCalendarSearch(ByVal FacilityID As Integer, ByVal Params As Object()) As DataSet
        Return CalendarSearch(Params, FacilityID)
    End Function

    ''' <summary>
    ''' The insert procedure's scalar result is returned as an Integer.
    ''' </summary>
    Public Function FacilityCalendarInsert(ByVal FacilityID As Integer, ByVal CalendarDataset As DataSet) As Integer
        Return InsertAlt(CalendarDataset, FacilityID)
    End Function

    Public Function GetEmployeeWorkingTime(ByVal EmployeeID As Integer, ByVal FromDate As Date, ByVal ToDate As Date) As DataSet
        ' The named argument leaves FacilityID and CalendarID at -1, so only @EmployeeID is added
        ' to the call.
        Return GetEffectiveCalendar(FromDate, ToDate, EmployeeID:=EmployeeID)
    End Function

    Public Function EmployeeCalendarSearch(ByVal EmployeeID As Integer, ByVal Params As Object()) As DataSet
        Return CalendarSearch(Params, EmployeeID:=EmployeeID)
    End Function

    Public Function EmployeeCalendarInsert(ByVal EmployeeID As Integer, ByVal CalendarDataset As DataSet) As Integer
        Return InsertAlt(CalendarDataset, EmployeeID:=EmployeeID)
    End Function

    Public Function GetProductionWorkStationWorkingTime(ByVal ProductionWorkStationID As Integer, ByVal FromDate As Date, ByVal ToDate As Date) As DataSet
        ' As with the employee version, only @ProductionWorkStationID is added, and CalendarID is
        ' never sent from this path.
        Return GetEffectiveCalendar(FromDate, ToDate, ProductionWorkStationID:=ProductionWorkStationID)
    End Function

    Public Function ProductionWorkStationCalendarSearch(ByVal ProductionWorkStationID As Integer, ByVal Params As Object()) As DataSet
        Return CalendarSearch(Params, ProductionWorkStationID:=ProductionWorkStationID)
    End Function

    Public Function ProductionWorkStationCalendarInsert(ByVal ProductionWorkStationID As Integer, ByVal CalendarDataset As DataSet) As Integer
        Return InsertAlt(CalendarDataset, ProductionWorkStationID:=ProductionWorkStationID)
    End Function

    ''' <summary>
    ''' This and the other overrides down to VerifyUserPermissions1 throw unconditionally, so
    ''' calendar objects do not support the user-field, user-restriction, where-used or permission
    ''' operations of the base class.
    ''' </summary>
    Public Overrides Sub BatchUpdateUserFieldData(tdtUserField As DataSet, objDataSet As DataSet)
        Throw New System.NotSupportedException()
    End Sub

    Public Overrides Sub DeleteUserRestrictionData(tintEntityID As Integer)
        Throw New System.NotSupportedException()
    End Sub

    Public Overrides Function GetUserFieldBatchData() As DataSet
        Throw New System.NotSupportedException()
    End Function

    Public Overrides Function GetUserFieldData(pIntID As Integer) As DataSet
        Throw New System.NotSupportedException()
    End Function

    Public Overrides Function GetUserFields() As DataSet
        Throw New System.NotSupportedException()
    End Function

    Public Overrides Function GetUserRestrictionData(PIntID As Integer, Optional FacilityID As Integer = 0) As DataSet
        Throw New System.NotSupportedException()
    End Function

    Public Overrides Function GetWhereUsed(pFieldName As String, pFieldID As Object) As DataSet
        Throw New System.NotSupportedException()
    End Function

    ''' <summary>
    ''' A generic insert has no owner to attach the calendar to. The owner-specific insert methods
    ''' go through InsertAlt, which sends the owner ID with the XML.
    ''' </summary>
    Public Overrides Function Insert(ByVal tobjDataSet As DataSet) As Integer
        Throw New System.NotSupportedException("Use specific Facility, Employee or ProductionWorkStation Calendar Insert")
    End Function

    Public Overrides Sub UpdateUserFieldData(tintEntityID As Integer, objDataSet As DataSet)
        Throw New System.NotSupportedException()
    End Sub

    Public Overrides Sub UpdateUserFields(objDataSet As DataSet)
        Throw New System.NotSupportedException()
    End Sub

    Public Overrides Sub UpdateUserRestrictionData(tintEntityID As Integer, objDataSet As DataSet)
        Throw New System.NotSupportedException()
    End Sub

    Public Overrides Function VerifyUserPermissions1(pAction As Base.BaseBusinessObject.enuSystemAction) As Boolean
        Throw New System.NotSupportedException()
    End Function

    Public Overrides Function Search(ByVal tarrParameters() As Object) As DataSet
        Throw New System.NotSupportedException("Use specific Facility, Employee or ProductionWorkStation Calendar Searches")
    End Function

    ''' <summary>
    ''' The first two returned tables are named PlanningCalendar and PlanningCalendar_Meta. Any
    ''' further tables keep their default names, and fewer than two tables makes the second rename
    ''' throw.
    ''' </summary>
    Public Overloads Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet
        Dim db As New Support.Database(Me.StoredProcGetByID, Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", tintEntityID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias1 & "Object"
        dsReturn.Tables(0).TableName = TableAlias1
        dsReturn.Tables(1).TableName = TableAlias1 & "_Meta"
        Return dsReturn
    End Function

    Public Overloads Sub Update(tobjDataSet As Object)
        MyBase.Update(tobjDataSet)
    End Sub

    Public Overloads Overrides Sub Delete(tintEntityID As Integer)
        MyBase.Delete(tintEntityID)
    End Sub

#Region "CalendarWorkWeek"
    ''' <summary>
    ''' Only the first table is renamed, and the dataset is named PlanningCalendarObject, the same
    ''' name used by GetByID.
    ''' </summary>
    Public Function GetCalendarWorkingWeeks(ByVal CalendarID As Integer) As DataSet
        Dim db As New Support.Database("p_obj_planningcalendar_getworkweeks", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias1 & "Object"
        dsReturn.Tables(0).TableName = TableAlias3 'PlanningWorkWeek
        Return dsReturn
    End Function

    ''' <summary>
    ''' Six tables are expected in a fixed order: work week, time periods and working time, each
    ''' followed by its metadata table. A shorter result throws at the first missing index.
    ''' </summary>
    Public Function CalendarWorkingWeekGetByID(ByVal tintEntityID As Integer) As DataSet
        Dim db As New Support.Database("p_obj_planningworkweek_getbyid", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", tintEntityID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias3 & "Object"
        dsReturn.Tables(0).TableName = TableAlias3 'PlanningWorkWeek
        dsReturn.Tables(1).TableName = TableAlias3 & "_Meta"
        dsReturn.Tables(2).TableName = TableAlias4 'PlanningTimePeriod
        dsReturn.Tables(3).TableName = TableAlias4 & "_Meta" 'PlanningTimePeriod_Meta
        dsReturn.Tables(4).TableName = TableAlias5 ' PlanningWorkingTime
        dsReturn.Tables(5).TableName = TableAlias5 & "_Meta" 'PlanningWorkingTime_Meta
        Return dsReturn
    End Function

    Public Function CalendarWorkingWeekInsert(ByVal CalendarID As Integer, ByVal tobjDataset As DataSet) As Integer
        StripMetadata(tobjDataset)
        Dim db As New Support.Database("p_obj_planningworkweek_insert", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        db.Add("@xml", tobjDataset.GetXml)
        Return db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Function

    ''' <summary>
    ''' Only the user name and XML are sent, so the work week being updated must be identified
    ''' inside the XML itself.
    ''' </summary>
    Public Sub CalendarWorkingWeekUpdate(ByVal tobjDataset As DataSet)
        StripMetadata(tobjDataset)
        Dim db As New Support.Database("p_obj_planningworkweek_update", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@xml", tobjDataset.GetXml)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub

    Public Sub CalendarWorkingWeekDeleteByID(ByVal tintEntityID As Integer)
        Dim db As New Support.Database("p_obj_planningworkweek_deletebyid", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", tintEntityID)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub
#End Region

#Region "CalendarBase"
    ''' <summary>
    ''' The dataset is named after PlanningCalendarBase, not PlanningCalendar, and two tables are
    ''' expected: the base calendar rows and their metadata.
    ''' </summary>
    Public Function GetCalendarBaseInstances(ByVal CalendarID As Integer) As DataSet
        Dim db As New Support.Database("p_obj_planningcalendar_getbasecalendars", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias2 & "Object"
        dsReturn.Tables(0).TableName = TableAlias2
        dsReturn.Tables(1).TableName = TableAlias2 & "_Meta"
        Return dsReturn
    End Function

    ''' <summary>
    ''' The calendar's base calendar rows travel together as one XML document, with the calendar ID
    ''' sent alongside.
    ''' </summary>
    Public Sub UpdateCalendarBaseInstances(ByVal CalendarID As Integer, ByVal tobjDataset As DataSet)
        StripMetadata(tobjDataset)
        Dim db As New Support.Database("p_obj_planningcalendar_updatebasecalendars", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        db.Add("@xml", tobjDataset.GetXml)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub
#End Region

#Region "CalendarExceptions"
    ''' <summary>
    ''' The exception list comes back as a single table, named PlanningException, in a dataset named
    ''' PlanningCalendarObject.
    ''' </summary>
    Public Function GetCalendarExceptions(ByVal CalendarID As Integer) As DataSet
        Dim db As New Support.Database("p_obj_planningcalendar_getexceptions", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias1 & "Object"
        dsReturn.Tables(0).TableName = TableAlias6 'PlanningException
        Return dsReturn
    End Function

    ''' <summary>
    ''' Four tables are expected: the exception, its metadata, and the exception's working time rows
    ''' with their metadata.
    ''' </summary>
    Public Function CalendarExceptionGetByID(ByVal tintEntityID As Integer) As DataSet
        Dim db As New Support.Database("p_obj_planningexception_getbyid", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", tintEntityID)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias6 & "Object"
        dsReturn.Tables(0).TableName = TableAlias6
        dsReturn.Tables(1).TableName = TableAlias6 & "_Meta"
        dsReturn.Tables(2).TableName = TableAlias5 'PlanningWorkingTime
        dsReturn.Tables(3).TableName = Me.TableAlias5 & "_Meta" 'PlanningWorkingTime_Meta
        Return dsReturn
    End Function

    Public Function CalendarExceptionInsert(ByVal CalendarID As Integer, ByVal tobjDataset As DataSet) As Integer
        StripMetadata(tobjDataset)
        Dim db As New Support.Database("p_obj_planningexception_insert", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", CalendarID)
        db.Add("@xml", tobjDataset.GetXml)
        Return db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Function

    ''' <summary>
    ''' The exception to update is identified only through the XML, since no ID parameter is sent.
    ''' </summary>
    Public Sub CalendarExceptionUpdate(ByVal tobjDataset As DataSet)
        StripMetadata(tobjDataset)
        Dim db As New Support.Database("p_obj_planningexception_update", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@xml", tobjDataset.GetXml)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub

    Public Sub CalendarExceptionDeleteByID(ByVal tintEntityID As Integer)
        Dim db As New Support.Database("p_obj_planningexception_deletebyid", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@id", tintEntityID)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub
#End Region

#Region "Common private sub routines"
    ''' <summary>
    ''' Each owner ID is sent only when above zero, so the -1 defaults and 0 both mean not given.
    ''' CalendarID is checked only inside the facility branch, and the dataset is named
    ''' PlanningCalendar without the Object suffix.
    ''' </summary>
    Private Function GetEffectiveCalendar(ByVal FromDate As Date, ByVal ToDate As Date, Optional ByVal FacilityID As Integer = -1, Optional ByVal CalendarID As Integer = -1, Optional ByVal EmployeeID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1) As DataSet
        Dim db As New Support.Database("p_obj_planningcalendar_get_effective", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@FromDate", FromDate)
        db.Add("@ToDate", ToDate)
        If FacilityID > 0 Then
            db.Add("@FacilityID", FacilityID)
            If CalendarID > 0 Then
                db.Add("@CalendarID", CalendarID)
            End If
        End If
        If EmployeeID > 0 Then
            db.Add("@EmployeeID", EmployeeID)
        End If
        If ProductionWorkStationID > 0 Then
            db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        End If
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = Me.TableAlias1
        ' The name is set literally here, and it matches the TableAlias5 value set in the
        ' constructor.
        dsReturn.Tables(0).TableName = "PlanningWorkingTime"
        Return dsReturn
    End Function

    Private Function CalendarSearch(ByVal Params As Object(), Optional ByVal FacilityID As Integer = -1, Optional ByVal EmployeeID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1) As DataSet
        Dim db As New Support.Database(Me.StoredProcSearch, Me.ConnectString, True)
        db.Add("@username", Me.UserName)

        'force parameters
        If UBound(Params, 1) < 2 Then ReDim Preserve Params(2)

        ' We assume that parameters 1 and 2 are rows (int) and Id (int) followed by Name (String)
        ' ideally this should actually test the types but we'll take a shortcut for now and
        ' base assumption on length.

        If Not Params(0) Is Nothing AndAlso Params(0) > 0 Then db.Add("@rows", Params(0))
        If Not Params(1) Is Nothing AndAlso Params(1) > 0 Then db.Add("@id", Params(1))
        ' Nothing and "" both count as empty here, so no @name parameter is added for them.
        If Not String.IsNullOrEmpty(Params(2)) Then db.Add("@name", Params(2))
        If FacilityID > 0 Then db.Add("@FacilityID", FacilityID)
        If EmployeeID > 0 Then db.Add("@EmployeeID", EmployeeID)
        If ProductionWorkStationID > 0 Then db.Add("@ProductionWorkStationID", ProductionWorkStationID)

        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturn.DataSetName = TableAlias1
        ' The result table takes the search alias, and the dataset takes the calendar alias
        ' without a suffix.
        dsReturn.Tables(0).TableName = TableAliasSearch
        Return dsReturn
    End Function

    ''' <summary>
    ''' The owner ID is added only when positive, then the XML. A caller that passes none, or only
    ''' non-positive IDs, sends the XML with no owner.
    ''' </summary>
    Private Function InsertAlt(ByVal tobjDataSet As DataSet, Optional ByVal FacilityID As Integer = -1, Optional ByVal EmployeeID As Integer = -1, Optional ByVal ProductionWorkStationID As Integer = -1) As Integer
        StripMetadata(tobjDataSet)
        Dim db As New Support.Database(Me.StoredProcInsert, Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        If FacilityID > 0 Then db.Add("@FacilityID", FacilityID)
        If EmployeeID > 0 Then db.Add("@EmployeeID", EmployeeID)
        If ProductionWorkStationID > 0 Then db.Add("@ProductionWorkStationID", ProductionWorkStationID)
        db.Add("@XML", tobjDataSet.GetXml)
        Return db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Function
#End Region

End Class
End Namespace
