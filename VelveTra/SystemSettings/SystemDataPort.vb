' Configures the data port entity for searching only: the search alias and search procedure are
' set, while the insert, update, delete, get-by-ID and import names stay empty.
Imports VelveTra.Base

Namespace SystemSettings
Public Class SystemDataPort
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemDataPort"
        Me.TableAlias2 = ""
        Me.TableAlias3 = ""
        Me.TableAliasSearch = "SystemDataPort"
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = "p_obj_systemdataport_search"
        Me.StoredProcGetByID = ""
        Me.StoredProcImport = ""
    End Sub

End Class
End Namespace
