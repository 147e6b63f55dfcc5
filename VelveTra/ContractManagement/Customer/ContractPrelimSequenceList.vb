' Configures the base business object for a listing's preliminary sequence list with get-by-ID and
' extended update procedures. UpdateEx saves that list, scoped to one contract listing, by sending
' it as XML.
Option Strict Off
Imports System
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement.Customer


Public Class ContractPrelimSequenceList
    Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractPrelimSequenceList"
        Me.TableAlias2 = "ContractPrelimSequenceList_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "ContractPrelimSequenceList"
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = "p_obj_customer_listing_sequencelist_updateex"
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_customer_listing_sequencelist_getbyid"
    End Sub

    ''' <summary>
    ''' tobjDataSet is typed Object, so under Option Strict Off GetXml is bound at run time; any
    ''' object without that method fails only when called. The method returns silently when no
    ''' update procedure is configured.
    ''' </summary>
    Public Sub UpdateEx(ByVal tobjDataSet As Object, ByVal tintContractListingID As Integer)
        Dim om As Database

        If StoredProcUpdate = "" Then Exit Sub

        om = New Database(StoredProcUpdate, Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@ContractListingID", tintContractListingID)
        om.Add("@XML", tobjDataSet.GetXml)
        om.Execute(Database.ResultType.Scalar, False, True)
    End Sub

End Class

End Namespace
