Imports VelveTra.Base
Imports VelveTra.Support

Namespace ContractManagement
''' <summary>
''' All functions relating to database connection and communication for ContractBudgetManualPostingController
''' </summary>
''' <remarks></remarks>
Public Class ContractBudgetManualPosting
    Inherits BaseBusinessObject
    ''' <summary>
    ''' Initialises ContractBudgetManualPosting class parameters
    ''' </summary>
    ''' <param name="tstrUserName">Logged on username</param>
    ''' <param name="tstrConnectString">Database connection string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        ' These aliases are plural, unlike the "ContractBudgetTransaction" aliases used by
        ' ContractBudget.
        Me.TableAlias1 = "ContractBudgetTransactions"
        Me.TableAlias2 = "ContractBudgetTransactions_Meta"


        Me.TableAliasSearch = "ContractBudgetTransactions"

        ' No search procedure is set here, although the other procedure names are.
        Me.StoredProcInsert = "p_obj_contractbudget_manualposting_insert"
        Me.StoredProcUpdate = "p_obj_contractbudget_manualposting_update"
        Me.StoredProcDelete = "p_obj_contractbudget_manualposting_delete"
        Me.StoredProcGetByID = "p_obj_contractbudget_manualposting_getbyid"
        Me.StoredProcDeleteByID = "p_obj_contractbudget_manualposting_deletebyid"

    End Sub

End Class
End Namespace
