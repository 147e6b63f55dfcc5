' Configures the project entity on BaseBusinessObject with its tables and stored procedures, with
' no logic of its own.
Imports VelveTra.Base

Namespace SystemSettings
Public Class Project
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "Project"
        Me.TableAlias2 = "Project_Meta"
        Me.TableAliasSearch = "Project"
        Me.StoredProcInsert = "p_obj_Project_insert"
        Me.StoredProcUpdate = "p_obj_Project_update"
        Me.StoredProcDelete = "p_obj_Project_delete"
        Me.StoredProcSearch = "p_obj_Project_search"
        Me.StoredProcGetByID = "p_obj_Project_getbyid"
        ' Project names a delete-by-ID procedure but no export or import procedure.
        Me.StoredProcDeleteByID = "p_obj_Project_deletebyid"
    End Sub

End Class
End Namespace
