' Configures the base object for category rules and their items. It supplies four table aliases
' and a routine name for each standard operation, and adds no methods.
Namespace QS

    Public Class QSCategoryRule
        Inherits VelveTra.Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSCategoryRule"
            Me.TableAlias2 = "QSCategoryRule_Meta"
            Me.TableAlias3 = "QSCategoryRuleItem"
            Me.TableAlias4 = "QSCategoryRuleItem_Meta"
            ' The search alias uses the category table rather than the rule table set in
            ' TableAlias1.
            Me.TableAliasSearch = "QSCategory"

            Me.StoredProcInsert = "p_obj_qs_category_rule_insert"
            Me.StoredProcUpdate = "p_obj_qs_category_rule_update"
            Me.StoredProcDelete = "p_obj_qs_category_rule_delete"
            Me.StoredProcSearch = "p_obj_qs_category_rule_search"
            Me.StoredProcGetByID = "p_obj_qs_category_rule_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_qs_category_rule_deletebyid"

        End Sub

    End Class

End Namespace
