' Loads module navigation data for the current user. GetModuleObjects lists system objects for an
' access type, and GetNavigationFormDetails returns a module's objects, report groups, reports and
' optionally videos. Both send the user name, name the DataSet Root and rename tables by position.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class SystemModule
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemModule"
        Me.TableAlias2 = ""
        Me.TableAliasSearch = ""
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_systemmodule_getbyid"
    End Sub

    ''' <summary>
    ''' Returns the objects for the given access type with the first table renamed SystemObjects; an
    ''' empty result comes back untouched apart from the Root name.
    ''' </summary>
    Public Function GetModuleObjects(ByVal tstrAccessType As String) As DataSet
        Dim objDB As New Database("p_obj_systemmodule_get_module_objects", MyBase.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@access_type", tstrAccessType)
        Dim dtsResult As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        dtsResult.DataSetName = "Root"
        If dtsResult.Tables.Count <> 0 Then
            dtsResult.Tables(0).TableName = "SystemObjects"
        End If

        Return dtsResult
    End Function


    ''' <summary>
    ''' Renames tables by position, so once any table is returned the procedure must supply at least
    ''' three; a fourth, when present, becomes Videos.
    ''' </summary>
    Public Function GetNavigationFormDetails(ByVal intSystemModule As Integer) As DataSet
        Dim objDB As New Database("p_obj_systemmodule_get_navigatation_form_details", MyBase.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@id", intSystemModule)
        Dim dtsResult As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        dtsResult.DataSetName = "Root"
        If dtsResult.Tables.Count <> 0 Then
            dtsResult.Tables(0).TableName = "SystemObjects"
            dtsResult.Tables(1).TableName = "ReportGroups"
            dtsResult.Tables(2).TableName = "Reports"
            If dtsResult.Tables.Count >= 4 Then
                dtsResult.Tables(3).TableName = "Videos"
            End If
        End If

        Return dtsResult
    End Function

End Class
End Namespace
