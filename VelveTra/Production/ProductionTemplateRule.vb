' Sets up the business object for production template rules and their items and adds no methods of
' its own. The constructor names the rule and rule item tables with their metadata tables. It also
' names the insert, update, delete, search, get-by-ID and delete-by-ID procedures. The search
' alias is ProductionTemplate, not ProductionTemplateRule.
Option Strict Off

Imports System.Data.SqlClient

Namespace Production


    Public Class ProductionTemplateRule
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionTemplateRule"
            Me.TableAlias2 = "ProductionTemplateRule_Meta"
            Me.TableAlias3 = "ProductionTemplateRuleItem"
            Me.TableAlias4 = "ProductionTemplateRuleItem_Meta"
            Me.TableAliasSearch = "ProductionTemplate"
            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_productiontemplaterule_insert"
            Me.StoredProcUpdate = "p_obj_productiontemplaterule_update"
            Me.StoredProcDelete = "p_obj_productiontemplaterule_delete"
            Me.StoredProcSearch = "p_obj_productiontemplaterule_search"
            Me.StoredProcGetByID = "p_obj_productiontemplaterule_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_productiontemplaterule_deletebyid"
        End Sub

    End Class

End Namespace
