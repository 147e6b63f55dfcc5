Namespace SystemSettings
''' <summary>
''' The TaxCode encapsulates the Business Logic required to perform all actions required for the 
''' Tax Code business Entity
''' </summary>
''' <remarks></remarks>
Public Class TaxCode
    Inherits VelveTra.Base.BaseBusinessObject


    ''' <summary>
    ''' Creates an instance of the TaxCode class
    ''' </summary>
    ''' <param name="tstrUserName">Name associated with adding, updating and deleting Tax Codes</param>
    ''' <param name="tstrConnectString">Connection string for the database that stores and retrieves Tax Code information from</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' These names must match the tax code tables and stored procedures in the database. Unlike
        ' SystemUpdate, this class also names export, import and delete-by-id procedures.
        TableAlias1 = "TaxCode"
        TableAlias2 = "TaxCode_Meta"

        TableAliasSearch = "TaxCode"

        StoredProcInsert = "p_obj_TaxCode_insert"
        StoredProcUpdate = "p_obj_TaxCode_update"
        StoredProcDelete = "p_obj_TaxCode_delete"
        StoredProcSearch = "p_obj_TaxCode_search"
        StoredProcGetByID = "p_obj_TaxCode_getbyid"
        StoredProcExport = "p_obj_TaxCode_export"
        StoredProcImport = "p_obj_TaxCode_import"
        StoredProcDeleteByID = "p_obj_TaxCode_deletebyid"

    End Sub

End Class
End Namespace
