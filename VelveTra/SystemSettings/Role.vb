' Configures roles over five table aliases: the role, its metadata, and the role-object,
' role-object-action and role-report tables. It also extends the inherited GetByID so the returned
' DataSet links each role object to its actions.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class Role
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "Role"
        Me.TableAlias2 = "Role_Meta"
        Me.TableAlias3 = "RoleObject"
        Me.TableAlias4 = "RoleObjectAction"
        Me.TableAlias5 = "RoleReport"
        Me.TableAliasSearch = "Language"
        Me.StoredProcInsert = "p_obj_role_insert"
        Me.StoredProcUpdate = "p_obj_role_update"
        Me.StoredProcDelete = "p_obj_role_delete"
        Me.StoredProcSearch = "p_obj_role_search"
        Me.StoredProcGetByID = "p_obj_role_getbyid"
        Me.StoredProcImport = "p_obj_role_import"
        Me.StoredProcExport = "p_obj_role_Export"
        Me.StoredProcDeleteByID = "p_obj_role_deletebyid"
    End Sub

    ''' <summary>
    ''' Loads the role through the base lookup. When at least four tables come back, it adds a
    ''' relation from RoleObject to RoleObjectAction on SystemObjectID, so a RoleObject row's
    ''' GetChildRows returns its actions. Both tables must carry exactly those names. Because the
    ''' relation creates constraints by default, duplicate SystemObjectID values in RoleObject, or
    ''' action rows with no matching object, make Relations.Add throw.
    ''' </summary>
    Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As System.Data.DataSet
        Dim dsGetByID As DataSet
        dsGetByID = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)
        If dsGetByID.Tables.Count >= 4 Then
            dsGetByID.Relations.Add( _
                "RoleObjectAction", _
                dsGetByID.Tables("RoleObject").Columns("SystemObjectID"), _
                dsGetByID.Tables("RoleObjectAction").Columns("SystemObjectID"))
        End If
        Return dsGetByID
    End Function
End Class
End Namespace
