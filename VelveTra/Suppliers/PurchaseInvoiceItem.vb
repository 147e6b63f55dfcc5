' Manages purchase invoice lines through stored procedures. It maps the item tables and
' procedures, with no search, import or export procedure, and adds two delete helpers that each
' call a procedure with the current user name.
Imports System
Namespace Suppliers
''' <summary>
''' Represents the PurchaseInvoiceItem table in the database.
''' </summary>
Public Class PurchaseInvoiceItem
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "
#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the PurchaseInvoiceItem class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "PurchaseInvoiceItem"
        Me.TableAlias2 = "PurchaseInvoiceItem_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "PurchaseInvoiceItem"

        Me.StoredProcInsert = "p_obj_purchaseinvoiceitem_insert"
        Me.StoredProcUpdate = "p_obj_purchaseinvoiceitem_update"
        Me.StoredProcDelete = "p_obj_purchaseinvoiceitem_delete"
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_purchaseinvoiceitem_getbyid"

        Me.StoredProcImport = ""
        Me.StoredProcExport = ""

        Me.StoredProcDeleteByID = "p_obj_purchaseinvoiceitem_deletebyid"
    End Sub
#End Region

    Public Sub DeletePurchaseInvoiceItemByID(ByVal pintPurchaseInvoiceItemID As Integer)

        Dim lobjTransactionTemplates As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_deletebyid", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pintPurchaseInvoiceItemID)

        lobjTransactionTemplates = lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    Public Sub DeletePurchaseInvoiceItem(ByVal pobjDataset As DataSet)
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_delete", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@XML", pobjDataset.GetXml())


        lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)
    End Sub

End Class
End Namespace
