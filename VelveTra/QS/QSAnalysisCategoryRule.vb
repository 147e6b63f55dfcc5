' Configures the base object for category rules within an analysis. It sets rule and rule-item
' table aliases and a routine name for each standard operation. The class adds no methods of its
' own.
Namespace QS

    Public Class QSAnalysisCategoryRule
        Inherits VelveTra.Base.BaseBusinessObject

        ''' <summary>
        ''' Export and import routine names are empty strings, while the other six operations each
        ''' get a named routine.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSAnalysisCategoryRule"
            Me.TableAlias2 = "QSAnalysisCategoryRule_Meta"
            Me.TableAlias3 = "QSAnalysisCategoryRuleItem"
            Me.TableAlias4 = "QSAnalysisCategoryRuleItem_Meta"
            Me.TableAliasSearch = "QSAnalysisCategory"

            Me.StoredProcInsert = "p_obj_qs_analysis_category_rule_insert"
            Me.StoredProcUpdate = "p_obj_qs_analysis_category_rule_update"
            Me.StoredProcDelete = "p_obj_qs_analysis_category_rule_delete"
            Me.StoredProcSearch = "p_obj_qs_analysis_category_rule_search"
            Me.StoredProcGetByID = "p_obj_qs_analysis_category_rule_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_qs_analysis_category_rule_deletebyid"

        End Sub

    End Class

End Namespace
