' Configures the base business object for contract batches with only update and get-by-ID
' procedures; insert, delete, search and delete by ID are set empty.
Option Strict Off
Imports System
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement

Public Class CustomerContractBatch
    Inherits VelveTra.Base.BaseBusinessObject


    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractBatch"
        Me.TableAlias2 = "ContractBatch_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAliasSearch = "ContractBatch"
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = "p_obj_customer_contract_batch_update"
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_customer_contract_batch_getbyid"
        Me.StoredProcDeleteByID = ""
    End Sub

End Class

End Namespace
