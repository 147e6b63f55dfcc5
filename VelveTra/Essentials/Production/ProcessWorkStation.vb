' Loads and saves Essentials process and workstation data for the current user through two stored
' procedures. GetProcesses names the four returned tables. UpdateProcesses sends a data set back
' as GetXml text, where those table names become the row element names that the procedure
' receives.
Namespace Essentials.Production
    Public Class ProcessWorkStation
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

        End Sub

        Public Function GetProcesses() As DataSet

            Dim db As New Support.Database("p_obj_essentials_processworkstation_getlist", ConnectString, True)
            db.Add("@username", UserName)
            GetProcesses = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetProcesses.DataSetName = "EssentialsProcessWorkstations"

            If GetProcesses.Tables.Count <> 0 Then
                ' Names are given by position, so they rely on the procedure returning its result
                ' sets in this order.
                GetProcesses.Tables(0).TableName = "ProductionTemplates"
                GetProcesses.Tables(1).TableName = "MarkItemProcesses"
                GetProcesses.Tables(2).TableName = "MarkProcesses"
                GetProcesses.Tables(3).TableName = "ProcessCAM"
            End If

            Return GetProcesses

        End Function

        Public Sub UpdateProcesses(ByVal NewData As DataSet)

            Dim db As New Support.Database("p_obj_essentials_processworkstation_update", ConnectString, True)
            db.Add("@username", UserName)
            ' The whole data set, including any unchanged rows, goes into a single @xml parameter.
            db.add("@xml", NewData.GetXml)
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

    End Class
End Namespace
