' Configures notes on system objects for reading and updating only: the get-by-ID and update
' procedures are named, while insert, delete and search stay empty.
Imports VelveTra.Base

Namespace SystemSettings
Public Class SystemObjectNote
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemObjectNote"
        Me.TableAlias2 = "SystemObjectNote_Meta"
        Me.TableAliasSearch = "SystemObjectNote"
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = "p_obj_systemobjectnote_update"
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_systemobjectnote_getbyid"
    End Sub

End Class
End Namespace
