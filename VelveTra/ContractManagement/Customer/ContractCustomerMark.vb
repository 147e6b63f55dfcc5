' Provides customer listing mark data on top of the base business object. Its four table aliases
' cover marks, sequences and their metadata. GetByIDEx loads one mark by both an item ID and a
' listing ID, then applies the base table renaming. UpdateItemStatus and GetMarkStatus call
' dedicated procedures directly, and GetMarkStatus returns Mark and MarkSequence tables joined by
' a relation.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement.Customer


Public Class ContractCustomerMark
    Inherits VelveTra.Base.BaseBusinessObject


    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractPrelimMark"
        Me.TableAlias2 = "ContractPrelimMark_Meta"
        Me.TableAlias3 = "ContractPrelimMarkSequence"
        Me.TableAlias4 = "ContractPrelimMarkSequence_Meta"
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "ContractPrelimMark"
        Me.StoredProcInsert = "p_obj_customer_listing_mark_insert"
        Me.StoredProcUpdate = "p_obj_customer_listing_mark_update"
        Me.StoredProcDelete = "p_obj_customer_listing_mark_delete"
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_customer_listing_mark_getbyid"
        Me.StoredProcDeleteByID = "p_obj_customer_listing_mark_deletebyid"
    End Sub

    ''' <summary>
    ''' Returns Nothing, instead of throwing, when no get-by-ID procedure is configured. The
    ''' DataSetName is built from TableAlias1, giving ContractPrelimMarkObject with the aliases set
    ''' in the constructor.
    ''' </summary>
    Public Overridable Function GetByIDEx(ByVal tintContractListingItemID As Integer, ByVal tintContractListingID As Integer) As DataSet
        Dim om As Database
        Dim objObjectData As DataSet

        If StoredProcGetByID = "" Then Return Nothing

        om = New Database(StoredProcGetByID, Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@id", tintContractListingItemID)
        om.Add("@contractlistingid", tintContractListingID)
        objObjectData = om.Execute(Database.ResultType.DataSet, False, True)
        objObjectData.DataSetName = TableAlias1 & "Object"

        ' This runs after the DataSetName is set, so the base renaming sees the final DataSet.
        RenameDataTables(objObjectData)

        Return objObjectData
    End Function

    Public Sub UpdateItemStatus(ByVal tintSequenceID As Integer, ByVal tintStatus As Integer)
        Dim om As Database = New Database("p_obj_customer_listing_mark_updatestatus", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@id", tintSequenceID)
        om.Add("@statusid", tintStatus)
        om.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Function GetMarkStatus(ByVal tintMarkID As Integer) As DataSet
        Dim om As Database
        Dim objObjectData As DataSet

        om = New Database("p_obj_customer_listing_mark_status", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@id", tintMarkID)
        objObjectData = om.Execute(Database.ResultType.DataSet, False, True)

        objObjectData.Tables.Item(0).TableName = "Mark"
        objObjectData.Tables.Item(1).TableName = "MarkSequence"
        ' The relation links each Mark to its MarkSequence rows by ContractPrelimMarkID. Its last
        ' argument False adds no constraints, so sequence rows without a parent mark are still
        ' allowed.
        objObjectData.Relations.Add("MarkSequence", objObjectData.Tables.Item(0).Columns.Item("ContractPrelimMarkID"), objObjectData.Tables.Item(1).Columns.Item("ContractPrelimMarkID"), False)

        Return objObjectData
    End Function

End Class

End Namespace
