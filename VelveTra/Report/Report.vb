' Runs reports that are defined in the database and manages report records through stored
' procedures. Execute first loads the report record with GetByID to find which stored procedure to
' run, then calls that procedure with the user name and positional parameters. Insert and Update
' replace the base versions so they can send an optional File value alongside the dataset XML. The
' remaining functions each fetch a single table, for parameter lists and for bulk reporting.
Imports System
Namespace Report
''' <summary>
''' Represents the Report table in the database.
''' </summary>
Public Class Report
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "

    ''' <summary>
    ''' Holds the name of the stored procedure most recently run by Execute; it keeps its previous
    ''' value when a report has no procedure.
    ''' </summary>
    Public mStoreProcedureExecuteName As String = ""
#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the Report class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "Report"
        Me.TableAlias2 = "Report_Meta"
        Me.TableAlias3 = "ReportParameter"
        Me.TableAlias4 = "ReportParameter_Meta"
        Me.TableAliasSearch = "Report"

        Me.StoredProcInsert = "p_obj_Report_insert"
        Me.StoredProcUpdate = "p_obj_Report_update"
        Me.StoredProcDelete = "p_obj_Report_delete"
        Me.StoredProcSearch = "p_obj_Report_search"
        Me.StoredProcGetByID = "p_obj_Report_getbyid"

        Me.StoredProcExport = "p_obj_Report_export"
        Me.StoredProcImport = "p_obj_Report_import"
    End Sub
#End Region

    ''' <summary>
    ''' Executes the given store proc, passing in the parameters passed.
    ''' </summary>
    ''' <param name="tintReportID"></param>
    ''' <param name="tarrParameters">The parameters to the stored proc.</param>
    ''' <returns>The DataSet containing the report results.</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal tintReportID As Integer, _
    ByVal tarrParameters() As Object, Optional ByVal tReturnRecords As Boolean = True) As DataSet

        Dim lintIndex As Integer
        Dim lobjDatabase As Support.Database
        ' Loads the report definition through the inherited GetByID; the result must hold a table
        ' named by TableAlias1 with at least one row, because row 0 supplies the procedure name.
        Dim DsResults As DataSet = Me.GetByID(tintReportID, False)
        Dim lValue As Object
        Dim lParameterName As String
        Dim mStoredProcedure As String = DsResults.Tables(Me.TableAlias1).Rows(0).Item("StoredProcedure")

        ' A report with no stored procedure returns its own definition dataset with the first
        ' table's columns removed, so callers get an empty Results table.
        If mStoredProcedure = "" Then
            DsResults.Tables(0).Columns.Clear()
        Else
            mStoreProcedureExecuteName = mStoredProcedure

            lobjDatabase = New Support.Database(mStoredProcedure, _
            Me.ConnectString, True)

            lobjDatabase.Add("@username", Me.UserName)

            If Not tarrParameters Is Nothing Then
                ' Parameters are positional: array index 0 becomes @p1, index 1 becomes @p2, and
                ' so on. A DBNull entry adds no parameter but still uses up its number, so {5,
                ' DBNull.Value, ""} sends @p1 = 5 and @p3 = "*" with no @p2.
                For lintIndex = 0 To tarrParameters.Length - 1
                    lValue = Nothing
                    lParameterName = "@p" & (lintIndex + 1)
                    lValue = tarrParameters(lintIndex)

                    If Not IsDBNull(lValue) Then
                        ' Len returns 0 for an empty string or Nothing, and such values are sent
                        ' as the literal "*" rather than as empty.
                        If Len(lValue) = 0 Then
                            lValue = "*"
                        End If
                        lobjDatabase.Add(lParameterName, lValue)
                    End If
                Next
            End If

            DsResults = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, tReturnRecords)
        End If

        'set the dataset name
        DsResults.DataSetName = "Results"
        ' Both branches rename the dataset and its first table to Results, so the dataset must
        ' contain at least one table.
        DsResults.Tables(0).TableName = "Results"

        Execute = DsResults

    End Function

    Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer

        ' With no insert procedure configured the function returns Nothing, which as an Integer is
        ' 0.
        If Me.StoredProcInsert = "" Then
            Return Nothing 'this allows for auditing with no insert. 
        Else
            Dim lobjDatabase As Support.Database

            lobjDatabase = New Support.Database(Me.StoredProcInsert, _
            Me.ConnectString, True)
            lobjDatabase.Add("@UserName", Me.UserName)
            ' The whole dataset is sent as XML. The File value from the first row of the first
            ' table is sent separately and only when it is not DBNull, so that table needs a File
            ' column and at least one row.
            lobjDatabase.Add("@XML", tobjDataSet.GetXml)
            If Not IsDBNull(tobjDataSet.Tables(0).Rows(0).Item("File")) Then
                lobjDatabase.Add("@File", tobjDataSet.Tables(0).Rows(0).Item("File"))
            End If
            Insert = lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

        End If

    End Function

    ''' <summary>
    ''' Mirrors Insert, but the parameter is typed Object, so GetXml and Tables are bound late at
    ''' run time and the scalar result is discarded; an empty update procedure makes the call do
    ''' nothing.
    ''' </summary>
    Public Overrides Sub Update(ByVal tobjDataSet As Object)

        If Me.StoredProcUpdate = "" Then Return

        Dim lobjDatabase As Support.Database

        lobjDatabase = New Support.Database(Me.StoredProcUpdate, _
        Me.ConnectString, True)
        lobjDatabase.Add("@UserName", Me.UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml)
        If Not IsDBNull(tobjDataSet.Tables(0).Rows(0).Item("File")) Then
            lobjDatabase.Add("@File", tobjDataSet.Tables(0).Rows(0).Item("File"))
        End If

        lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    Public Function GetReportParameterQueryList(ByVal tnLookupType As Byte, ByVal tcSQL As String, ByVal p1 As Object, ByVal p2 As Object) As DataTable
        Dim lobjDatabase As New Support.Database("p_obj_report_parameter_get_list_values", _
        Me.ConnectString, True)
        Dim mResults As DataSet

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@LookupType", tnLookupType)
        lobjDatabase.Add("@Sql", tcSQL)
        ' @p1 and @p2 are sent only when the arguments are not Nothing, so callers pass Nothing to
        ' leave them out.
        If p1 IsNot Nothing Then lobjDatabase.Add("@p1", p1)
        If p2 IsNot Nothing Then lobjDatabase.Add("@p2", p2)

        mResults = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        ' A single result table is returned, renamed Report_Parameter_Results; zero tables or
        ' several tables yield Nothing. GetBulkReports and GetBulkReportParameters follow the same
        ' rule with their own table names.
        If mResults.Tables.Count = 1 Then
            GetReportParameterQueryList = mResults.Tables(0)
            GetReportParameterQueryList.TableName = "Report_Parameter_Results"
        Else
            GetReportParameterQueryList = Nothing
        End If
        
    End Function

    Public Function GetBulkReports() As DataTable
        Dim lobjDatabase As New Support.Database("p_obj_report_getbulk_id", _
        Me.ConnectString, True)
        Dim mResults As DataSet

        lobjDatabase.Add("@username", Me.UserName)


        mResults = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        If mResults.Tables.Count = 1 Then
            GetBulkReports = mResults.Tables(0)
            GetBulkReports.TableName = "BulkReports"
        Else
            GetBulkReports = Nothing
        End If

    End Function

    Public Function GetBulkReportParameters(ByVal pReports As String) As DataTable
        Dim lobjDatabase As New Support.Database("p_obj_report_getbulk_parameters", _
        Me.ConnectString, True)
        Dim mResults As DataSet

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@XML", pReports)

        mResults = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        If mResults.Tables.Count = 1 Then
            GetBulkReportParameters = mResults.Tables(0)
            GetBulkReportParameters.TableName = "BulkReportParameters"
        Else
            GetBulkReportParameters = Nothing
        End If

    End Function

End Class
End Namespace
