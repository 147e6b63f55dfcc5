' Configures the inherited operations for currencies and adds a lookup by name. The import, export
' and delete-by-ID procedures are not set here, so those keep whatever the base class holds.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class Currency
    Inherits BaseBusinessObject
    
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        
        TableAlias1 = "Currency"
        TableAlias2 = "Currency_Meta"
        TableAliasSearch = "Currency"

        StoredProcInsert = "p_obj_Currency_insert"
        StoredProcUpdate = "p_obj_Currency_update"
        StoredProcDelete = "p_obj_Currency_delete"
        StoredProcSearch = "p_obj_Currency_search"
        StoredProcGetByID = "p_obj_Currency_getbyid"
    End Sub

    ''' <summary>
    ''' Returns the procedure's dataset unchanged, with default table names. Zero matches still
    ''' yield a dataset rather than Nothing only if the procedure returns a result set.
    ''' </summary>
    Public Function GetbyName(ByVal Name As String) As DataSet

        Dim lobjDatabase As New Database("p_obj_currency_getbyname", Me.ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@Name", Name)

        Return lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
    End Function

End Class
End Namespace
