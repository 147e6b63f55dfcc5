' Configures the base business object for contract priorities by setting three table aliases plus
' update and get-by-ID procedure names; it adds no members of its own.
Option Strict Off
Imports System
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement

Public Class ContractPriority
    Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractPriority"
        Me.TableAlias2 = "NonPrioritised"
        Me.TableAlias3 = "Prioritised"
        Me.StoredProcUpdate = "p_obj_contractpriority_update"
        Me.StoredProcGetByID = "p_obj_contractpriority_getbyid"
    End Sub


End Class

End Namespace
