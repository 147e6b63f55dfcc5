' Configures the inherited operations for facilities and adds read methods for facility details
' and report templates. A facility carries a second table pair for weekly task capacity, and
' import and export are set to empty strings. GetFacilityDetails and GetFacilityDefaultLocations
' call the same procedure. They differ only in what they keep: the first names both result sets,
' while the second drops the second set.
Imports VelveTra.Base
Imports System.Data.SqlClient
Imports System.Data
Imports VelveTra.Support

Namespace SystemSettings
Public Class Facility
    Inherits BaseBusinessObject

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "Facility"
        TableAlias2 = "Facility_Meta"
        ' TableAlias3 and TableAlias4 name the weekly capacity table and its metadata, a pair in
        ' addition to the facility tables.
        TableAlias3 = "FacilityTaskWeeklyCapacity"
        TableAlias4 = "FacilityTaskWeeklyCapacity_Meta"
        TableAliasSearch = "Facility"

        StoredProcInsert = "p_obj_Facility_insert"
        StoredProcUpdate = "p_obj_Facility_update"
        StoredProcDelete = "p_obj_Facility_delete"
        StoredProcSearch = "p_obj_Facility_search"
        StoredProcGetByID = "p_obj_Facility_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_Facility_deletebyid"


    End Sub

    Public Overridable Function GetFacilityDetails(ByVal FacilityID As Integer) As DataSet

        Dim lobjDatabase As New Database("p_obj_facility_getdetails", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@FacilityID", FacilityID)

        ' At least two result sets are expected: the first is named Facility and the second
        ' Locations. The dataset itself is also named Facility.
        Dim lDS As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lDS.DataSetName = "Facility"

        lDS.Tables(0).TableName = "Facility"
        lDS.Tables(1).TableName = "Locations"

        Return lDS

    End Function

    Public Function GetFacilityDefaultLocations(ByVal FacilityID As Integer) As DataSet

        Dim lobjDatabase As New Database("p_obj_facility_getdetails", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@FacilityID", FacilityID)

        Dim lDS As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lDS.DataSetName = "Facility"

        lDS.Tables(0).TableName = "Facility"
        ' Removing index 1 keeps only the Facility table from the shared procedure. If the
        ' procedure returned a single set, RemoveAt throws.
        lDS.Tables.RemoveAt(1)

        Return lDS

    End Function

    Public Function GetFacilityReportTemplate(ByVal FacilityID As Integer) As DataSet

        Dim lobjDatabase As New Database("p_obj_facility_getreporttemplates", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@FacilityID", FacilityID)

        Dim lDS As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lDS.DataSetName = "FacilityReportTemplates"

        ' Only the first result set is renamed; any further sets keep their default names.
        lDS.Tables(0).TableName = "FacilityReportTemplates"

        Return lDS

    End Function

End Class
End Namespace
