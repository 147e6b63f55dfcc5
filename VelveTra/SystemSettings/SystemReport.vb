' Configures report lookups for reading only: the report and user-report tables and their metadata
' are aliased, and just the get-by-ID procedure is named.
Imports VelveTra.Base

Namespace SystemSettings
Public Class SystemReport
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemReport"
        Me.TableAlias2 = "SystemReport_Meta"
        Me.TableAlias3 = "UserReport"
        Me.TableAlias4 = "UserReport_Meta"
        Me.TableAliasSearch = "Report"
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_SystemReports_getbyid"
    End Sub

End Class
End Namespace
