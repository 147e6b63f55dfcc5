' Configures the base business object for customer contracts and their phases, with four table
' aliases and every standard stored procedure, including delete by ID.
Option Strict Off
Imports System
Imports System.Data.Sqlclient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement.Customer


Public Class CustomerContract
    Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "Contract"
        Me.TableAlias2 = "Contract_Meta"
        Me.TableAlias3 = "ContractPhase"
        Me.TableAlias4 = "ContractPhase_Meta"
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "Contract"
        Me.StoredProcInsert = "p_obj_customer_contract_insert"
        Me.StoredProcUpdate = "p_obj_customer_contract_update"
        Me.StoredProcDelete = "p_obj_customer_contract_delete"
        Me.StoredProcSearch = "p_obj_customer_contract_search"
        Me.StoredProcGetByID = "p_obj_customer_contract_getbyid"
        Me.StoredProcDeleteByID = "p_obj_customer_contract_deletebyid"
    End Sub

End Class

End Namespace
