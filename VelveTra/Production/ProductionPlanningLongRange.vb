' Reads and writes long-range production planning through the update and get procedure names set
' on the base class. The update sends a whole DataSet as XML. Both RetrieveData overloads call the
' same get procedure and then the inherited RenameDataTables. Only the dated overload also
' rewrites column names afterwards.
Namespace Production

    Public Class ProductionPlanningLongRange
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionPlanningLongRange"
            Me.TableAlias2 = "CapacityAvailable"
            Me.TableAlias3 = "ProductionPlanningLongRangeEvent"


            ' set stored procedure names here
            Me.StoredProcUpdate = "p_obj_production_planning_longrange_update"
            Me.StoredProcDelete = "p_obj_production_planning_longrange_delete"
            Me.StoredProcGetByID = "p_obj_production_planning_longrange_get"


        End Sub

        ''' <summary>
        ''' The current data of every table in tdsUpdates goes in one XML document, so a single call
        ''' carries all the changes.
        ''' </summary>
        Public Sub Updatedata(ByVal tdsUpdates As DataSet)
            Dim ldb As New Support.Database(Me.StoredProcUpdate, Me.connectstring, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@xml", tdsUpdates.GetXml())
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' Dates are sent as the strings given, without parsing, and an omitted tintFacility sends
        ''' -1.
        ''' </summary>
        Public Function RetrieveData(ByVal dteStartDate As String, ByVal dteEndDate As String, Optional ByVal tintFacility As Integer = -1) As DataSet

            Dim ldb As New Support.Database(Me.StoredProcGetByID, Me.connectstring, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@StartDate", dteStartDate)
            ldb.Add("@EndDate", dteEndDate)
            ldb.Add("@Facility", tintFacility)

            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            RenameDataTables(lds)


            Dim ldtb As DataTable
            Dim ldc As DataColumn
            ' In every table, each column whose name begins with WKCom_ has its spaces replaced by
            ' ~#~. For example, WKCom_Line A becomes WKCom_Line~#~A, which has no spaces and can
            ' be reversed with the opposite Replace.
            For Each ldtb In lds.Tables
                For Each ldc In ldtb.Columns
                    If ldc.ColumnName.StartsWith("WKCom_") Then
                        ldc.ColumnName = ldc.ColumnName.Replace(" ", "~#~")
                    End If

                Next
            Next

            Return lds


        End Function

        ''' <summary>
        ''' Calls the same procedure with only the user name, so no date or facility parameters are
        ''' sent, and WKCom_ column names keep their spaces.
        ''' </summary>
        Public Function RetrieveData() As DataSet

            Dim ldb As New Support.Database(Me.StoredProcGetByID, Me.connectstring, True)
            ldb.Add("@username", Me.UserName)

            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            RenameDataTables(lds)

            Return lds


        End Function
    End Class

End Namespace
