' Configures the base object for category sets and the categories within them. It gives four table
' aliases and a routine name for each standard operation except import and export.
Namespace QS

    Public Class QSCategorySet
        Inherits VelveTra.Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSCategorySet"
            Me.TableAlias2 = "QSCategorySet_Meta"
            Me.TableAlias3 = "QSCategorySetCategory"
            Me.TableAlias4 = "QSCategorySetCategory_Meta"
            ' The fifth and sixth aliases are set to empty, leaving four named tables for this
            ' object.
            Me.TableAlias5 = ""
            Me.TableAlias6 = ""
            Me.TableAliasSearch = "QSCategorySet"

            Me.StoredProcInsert = "p_obj_qs_category_set_insert"
            Me.StoredProcUpdate = "p_obj_qs_category_set_update"
            Me.StoredProcDelete = "p_obj_qs_category_set_delete"
            Me.StoredProcSearch = "p_obj_qs_category_set_search"
            Me.StoredProcGetByID = "p_obj_qs_category_set_getbyid"
            Me.StoredProcImport = ""
            Me.StoredProcExport = ""
            Me.StoredProcDeleteByID = "p_obj_qs_category_set_deletebyid"

        End Sub

    End Class

End Namespace
