' Manages category records and their units through the base object. Unlike the rule and set
' classes, it also names export and import routines. GetRules and SaveAsNew each open one Database
' for a named routine, with the user name first.
Imports VelveTra.Support

Namespace QS

    Public Class QSCategory
        Inherits VelveTra.Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSCategory"
            Me.TableAlias2 = "QSCategory_Meta"
            Me.TableAlias3 = "QSCategoryUnit"
            Me.TableAlias4 = "QSCategoryUnit_Meta"
            Me.TableAliasSearch = "QSCategory"

            Me.StoredProcInsert = "p_obj_qs_category_insert"
            Me.StoredProcUpdate = "p_obj_qs_category_update"
            Me.StoredProcDelete = "p_obj_qs_category_delete"
            Me.StoredProcSearch = "p_obj_qs_category_search"
            Me.StoredProcGetByID = "p_obj_qs_category_getbyid"
            ' Both export and import routine names are filled in here, whereas the category rule
            ' and category set classes leave them empty.
            Me.StoredProcExport = "p_obj_qs_category_export"
            Me.StoredProcImport = "p_obj_qs_category_import"
            Me.StoredProcDeleteByID = "p_obj_qs_category_deletebyid"

        End Sub

        ''' <summary>
        ''' The DataSet and its first table are renamed QSCategoryRules, so the result must contain
        ''' at least one table.
        ''' </summary>
        Public Function Getrules(ByVal pQSCategoryID As Integer) As DataSet
            Dim s As New Database("p_obj_qs_category_getrules", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@id", pQSCategoryID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSCategoryRules"
            dsResults.Tables(0).TableName = "QSCategoryRules"
            Return dsResults
        End Function

        Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer
            Dim s As New Database("p_obj_qs_category_save_as_new", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@XML", pobjDataSet.GetXml())
            Return s.Execute(Database.ResultType.Scalar, False, True)
        End Function

    End Class

End Namespace
