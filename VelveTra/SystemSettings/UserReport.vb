Namespace SystemSettings

    ''' <summary>
    ''' A custom report is stored as a header plus column detail, grouped column and parameter
    ''' tables. Each of these has its own _Meta alias.
    ''' </summary>
    Public Class UserReport
        Inherits Base.BaseBusinessObject


#Region "Class Construction"

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)
            Me.TableAlias1 = "UserReport"                       'This will be ID's alias
            Me.TableAlias2 = "UserReport_Meta"
            Me.TableAlias3 = "UserReportColumnDetail"           'The following table aliases defines the child items
            Me.TableAlias4 = "UserReportColumnDetail_Meta"
            Me.TableAlias5 = "UserReportColumnGrouped"
            Me.TableAlias6 = "UserReportColumnGrouped_Meta"
            Me.TableAlias7 = "UserReportParameter"
            Me.TableAlias8 = "UserReportParameter_Meta"
            Me.StoredProcInsert = "p_obj_userreport_insert"
            Me.StoredProcUpdate = "p_obj_userreport_update"
            Me.StoredProcGetByID = "p_obj_userreport_getbyid"
            Me.StoredProcImport = "p_obj_userreport_import"
            Me.StoredProcExport = "p_obj_userreport_export"
            Me.StoredProcDeleteByID = "p_obj_userreport_delete"

        End Sub

#End Region

#Region "User Report Functionalities"

		''' <summary>
		''' Check name that is set to custom reports.
		''' </summary>
		''' <param name="pStrName">User Report Name</param>
		''' <param name="pIntID">ID of User Report</param>
		''' <returns>Returns an integer</returns>
		Public Function CheckName(ByVal pStrName As String, ByVal pIntID As Integer) As Integer

			' The name is checked per user, because the user name is sent with it.
			Dim lobjDB As Support.Database = New Support.Database("p_obj_userreport_checkname", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)
			lobjDB.Add("@Name", pStrName)
			lobjDB.Add("@ID", pIntID)

			' CInt throws if the procedure returns a value that is not numeric.
			Return CInt(lobjDB.Execute(Support.Database.ResultType.Scalar, False, True))

		End Function

		''' <summary>
		''' Function to process the execution of the Custom Report
		''' </summary>
		''' <param name="pIntUserReportID">ID of UserReport</param>
		''' <param name="pParams">Parameters for the UserReport object</param>
		''' <returns>Returns a dataset</returns>
		Public Function ExecuteReport(ByVal pIntUserReportID As Integer, ByVal pParams As DataSet) As DataSet

			Dim lobjDB As New Support.Database("p_obj_userreport_execute", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)
			lobjDB.Add("@id", pIntUserReportID)

			' When no parameters are given, @XML is left out entirely, so the procedure's default
			' for @XML applies.
			If Not pParams Is Nothing Then
				' GetXml writes the DataSet and table names as XML elements, so those names must
				' match what the procedure reads.
				lobjDB.Add("@XML", pParams.GetXml)
			End If


			Return lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Function

		''' <summary>
		''' Fetching of Main views used in Custom Report
		''' </summary>
		''' <param name="pintModuleID">Module ID</param>
		''' <returns>Returns a Dataset</returns>
		Public Function GetMainViews(ByVal pintModuleID As Integer) As DataSet

			Dim lobjDB As New Support.Database("p_obj_userreport_getmainviews", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)
			lobjDB.Add("@ModuleID", pintModuleID)

			Return lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Function

		''' <summary>
		''' Fetching of other views to be joined in the custom report.
		''' </summary>
		''' <param name="pintMainViewID">Id of the main view</param>
		''' <param name="pintModuleID">Module ID</param>
		''' <returns>Returns a Dataset</returns>
		Public Function GetSecondaryViews(ByVal pintMainViewID As Integer, ByVal pintModuleID As Integer) As DataSet

			' Secondary views depend on the chosen main view, so a main view from GetMainViews
			' must be picked first.
			Dim lobjDB As New Support.Database("p_obj_userreport_getsecondaryviews", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)
			lobjDB.Add("@MainViewID", pintMainViewID)
			lobjDB.Add("@ModuleID", pintModuleID)

			Return lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Function

		''' <summary>
		''' Identifying the columns on the joined main view and the other views.
		''' </summary>
		''' <param name="pintMainViewID">Id of the main view</param>
		''' <param name="pintSecondaryViewID">Id of second view</param>
		''' <returns>Returns a Dataset</returns>
		Public Function GetViewColumns(ByVal pintMainViewID As Integer, ByVal pintSecondaryViewID As Integer) As DataSet

			Dim lobjDB As New Support.Database("p_obj_userreport_getviewcolumns", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)
			lobjDB.Add("@MainViewID", pintMainViewID)
			lobjDB.Add("@SecondaryViewID", pintSecondaryViewID)

			Return lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Function

		''' <summary>
		''' Clearing data stored during execution of custom report
		''' </summary>
		''' <returns>Returns a Dataset </returns>
		Public Function DeletePreview() As DataSet

			' Only the user name is passed, so all stored preview data for this user is cleared,
			' not just one report's.
			Dim lobjDB As New Support.Database("p_obj_userreport_delete_preview", Me.ConnectString, True)
			lobjDB.Add("@UserName", Me.UserName)

			Return lobjDB.Execute(Support.Database.ResultType.DataSet, False, True)

		End Function

#End Region

	End Class

End Namespace
