' Configures the shared base business object for lookups, with aliases for the lookup, its values
' and their metadata tables. It adds two direct stored procedure calls: one returns an extended
' lookup list, and one turns a lookup name and value name into the value's integer key.
Namespace SystemSettings
Public Class Lookup
    Inherits Base.BaseBusinessObject
    Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "Lookup"
        TableAlias2 = "Lookup_Meta"
        TableAlias3 = "LookupValue"
        TableAlias4 = "LookupValue_Meta"
        TableAliasSearch = "Lookup"
        StoredProcInsert = "p_obj_Lookup_insert"
        StoredProcUpdate = "p_obj_Lookup_update"
        StoredProcDelete = "p_obj_Lookup_delete"
        StoredProcSearch = "p_obj_Lookup_search"
        StoredProcGetByID = "p_obj_Lookup_GetByID"
        StoredProcImport = "p_obj_lookup_import"
        StoredProcExport = "p_obj_lookup_export"
    End Sub
    Public Function GetExtendedLookup(ByVal tstrLookupName As String, Optional ByVal pintDependantID As Integer = 0) As DataSet
        Dim db As New Support.Database("p_obj_lookup_get_extended", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@lookup_name", tstrLookupName)
        ' The dependant ID is always sent and is 0 when the caller gives none, so the procedure
        ' must treat 0 as no dependant.
        db.Add("@p1", pintDependantID)
        Dim dsReturnData As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        dsReturnData.DataSetName = "Root"
        ' A result with no tables is still returned, as an empty dataset named Root, so callers
        ' must check Tables.Count.
        If dsReturnData.Tables.Count <> 0 Then
            dsReturnData.Tables(0).TableName = "Lookup"
        Else
            ' return an empty dataset
        End If

        Return dsReturnData
    End Function
    Public Function GetLookupValueKey(tstrLookupName As String, tstrLookupValueName As String) As Integer
        Dim db As New Support.Database("p_obj_lookup_get_lookupvaluekey", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@lookupname", tstrLookupName)
        db.Add("@lookupvaluename", tstrLookupValueName)
        Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        ' The key is the first column of the first row. If no value matches, Rows(0) throws
        ' instead of returning a default.
        GetLookupValueKey = CInt(dsReturn.Tables(0).Rows(0).Item(0))
    End Function

End Class
End Namespace
