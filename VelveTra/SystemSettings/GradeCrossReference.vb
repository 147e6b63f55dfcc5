' Configures grade cross-references for import and export only. Insert, update, delete, search and
' get-by-ID are set to empty strings, leaving those inherited operations with no procedure name.
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data.SqlClient

Namespace SystemSettings
Public Class GradeCrossReference
    Inherits BaseBusinessObject
    
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        
        TableAlias1 = "GradeCrossReference"
        TableAlias2 = "GradeCrossReference_Meta"
        TableAliasSearch = "GradeCrossReference"

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = ""
        StoredProcGetByID = ""
        StoredProcExport = "p_obj_gradecrossreference_export"
        StoredProcImport = "p_obj_gradecrossreference_import"

    End Sub

End Class
End Namespace
