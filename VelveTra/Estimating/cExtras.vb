' Defines two business objects for estimate extras. Extra covers individual extras and adds
' lookups of extra types and calculation types, and ExtraGroup covers groups of extras with their
' member rows. Both are configured through their constructors, which register table aliases and
' procedure names with the base object. Each lookup runs one procedure with the user name and
' returns its DataSet.
Namespace Estimating

    Public Class Extra
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "Extra"
            Me.TableAlias2 = "Extra_Meta"
            ' Search results share the Extra alias.
            Me.TableAliasSearch = "Extra"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_Extra_insert"
            Me.StoredProcUpdate = "p_obj_Extra_update"
            Me.StoredProcDelete = "p_obj_Extra_delete"
            Me.StoredProcSearch = "p_obj_Extra_search"
            Me.StoredProcGetByID = "p_obj_Extra_getbyid"
            Me.StoredProcImport = "p_obj_Extra_import"
            Me.StoredProcExport = "p_obj_Extra_export"
            Me.StoredProcDeleteByID = "p_obj_extra_deletebyid"

        End Sub
#End Region

        Public Function GetExtraTypesEx() As DataSet
            Dim objDB As New Support.Database("p_obj_extra_getextratypes_search", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            ' The rename is skipped when no result set comes back, so an empty DataSet is returned
            ' instead of an exception.
            If objDataSet.Tables.Count <> 0 Then objDataSet.Tables(0).TableName = "ExtraTypes"
            Return objDataSet
        End Function

        Public Function GetCalculationTypesEx() As DataSet
            Dim objDB As New Support.Database("p_obj_extra_getcalculationtypes_search", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            ' The same guard applies here, and the table is named in upper case, CALCULATIONTYPE.
            If objDataSet.Tables.Count <> 0 Then objDataSet.Tables(0).TableName = "CALCULATIONTYPE"
            Return objDataSet
        End Function

    End Class

    Public Class ExtraGroup
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "ExtraGroup"
            Me.TableAlias2 = "ExtraGroup_Meta"
            ' ExtraGroupExtra and its _Meta companion form a second table pair alongside the
            ' group's own.
            Me.TableAlias3 = "ExtraGroupExtra"
            Me.TableAlias4 = "ExtraGroupExtra_Meta"
            Me.TableAliasSearch = "ExtraGroup"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_extragroup_insert"
            Me.StoredProcUpdate = "p_obj_extragroup_update"
            Me.StoredProcDelete = "p_obj_extragroup_delete"
            Me.StoredProcSearch = "p_obj_extragroup_search"
            Me.StoredProcGetByID = "p_obj_extragroup_getbyid"
            Me.StoredProcImport = "p_obj_extragroup_import"
            Me.StoredProcExport = "p_obj_extragroup_export"
            Me.StoredProcDeleteByID = "p_obj_extragroup_deletebyid"

        End Sub
#End Region

    End Class

End Namespace
