Namespace SystemSettings
''' <summary>
''' The SystemUpdate encapsulates the Business Logic required to perform all actions required for the System Update business Entity
''' </summary>
''' <remarks></remarks>
Public Class SystemUpdate
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Creates an instance of the SystemUpdate class
    ''' </summary>
    ''' <param name="tstrUserName">Name associated with adding, updating and deleting System Updates</param>
    ''' <param name="tstrConnectString">Connection string for the database that stores and retrieves System Update information from</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "SystemTask"
        TableAlias2 = "SystemTask_Meta"

        TableAliasSearch = "SystemTask"

        StoredProcInsert = "p_obj_systemupdate_insert"
        StoredProcUpdate = "p_obj_systemupdate_update"
        StoredProcDelete = "p_obj_systemupdate_delete"
        StoredProcSearch = "p_obj_systemupdate_search"
        StoredProcGetByID = "p_obj_systemupdate_getbyid"

    End Sub

    ''' <summary>
    ''' Get update file
    ''' </summary>
    ''' <param name="pVersionnumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUpdateFile(pVersionnumber As String) As DataSet

        Dim objDatabase As New Support.Database("p_obj_SystemUpdate_GetFile", ConnectString, True)

        objDatabase.Add("@username", UserName)
        objDatabase.Add("@VersionNo", pVersionnumber)
        Dim ds As DataSet = objDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ' DataSetName becomes the root element name if the set is written as XML.
        ds.DataSetName = "Update"
        Return ds
    End Function

    ''' <summary>
    ''' Get latest version
    ''' </summary>
    ''' <param name="Pversion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Getlatestversion(ByVal Pversion As String) As String

        Dim objDatabase As New Support.Database("p_obj_SystemUpdate_GetUpdateVersion", ConnectString, True)

        objDatabase.Add("@username", UserName)
        ' An empty or Nothing version omits @Version entirely, because in Visual Basic Nothing
        ' compares equal to an empty string.
        If Pversion <> "" Then
            objDatabase.Add("@Version", Pversion)
        End If


        Dim ds As DataSet = objDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ds.DataSetName = "Updateversions"
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Return ds.Tables(0).Rows(0)("Version")
        End If

        ' With no row, the Integer 0 converts to the string "0", so callers must check for "0"
        ' rather than an empty string.
        Return 0
    End Function

End Class
End Namespace
