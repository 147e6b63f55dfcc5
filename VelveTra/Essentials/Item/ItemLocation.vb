' Reads and saves the Essentials location list, passing the current user name to each of two
' stored procedures. GetLocationList renames its data set EssentialsLocations and its first table
' Locations. UpdateLocationList sends a data set as GetXml text, so an edited result of
' GetLocationList arrives with those names as its XML element names.
Namespace Essentials.Item
    Public Class ItemLocation
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

        End Sub

        Public Function GetLocationList() As DataSet

            Dim db As New Support.Database("p_obj_essentials_locations_getlist", ConnectString, True)
            db.Add("@username", UserName)
            GetLocationList = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetLocationList.DataSetName = "EssentialsLocations"

            ' Skips the table rename when the procedure returns no result set, which avoids an
            ' index error on Tables(0).
            If GetLocationList.Tables.Count <> 0 Then
                GetLocationList.Tables(0).TableName = "Locations"
            End If

            Return GetLocationList

        End Function

        Public Sub UpdateLocationList(ByVal dsUpdates As DataSet)

            Dim db As New Support.Database("p_obj_essentials_locations_update", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@xml", dsUpdates.GetXml)

            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

    End Class
End Namespace
