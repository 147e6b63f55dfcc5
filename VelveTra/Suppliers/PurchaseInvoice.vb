' Manages purchase invoices through stored procedures. The constructor maps the invoice tables and
' the CRUD procedure names and leaves import and export blank. Each extra method opens a
' Support.Database for one procedure and always passes the current user name first. Receipt lines
' and additions are looked up by supplier, optionally narrowed to a facility, and are then
' attached one at a time to an invoice with a quantity.
Imports System
Namespace Suppliers
''' <summary>
''' Represents the PurchaseInvoice table in the database.
''' </summary>
Public Class PurchaseInvoice
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "
#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the PurchaseInvoice class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "PurchaseInvoice"
        Me.TableAlias2 = "PurchaseInvoice_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "PurchaseInvoice"

        Me.StoredProcInsert = "p_obj_purchaseinvoice_insert"
        Me.StoredProcUpdate = "p_obj_purchaseinvoice_update"
        Me.StoredProcDelete = "p_obj_purchaseinvoice_delete"
        Me.StoredProcSearch = "p_obj_purchaseinvoice_search"
        Me.StoredProcGetByID = "p_obj_purchaseinvoice_getbyid"

        Me.StoredProcImport = ""
        Me.StoredProcExport = ""

        Me.StoredProcDeleteByID = "p_obj_purchaseinvoice_deletebyid"
    End Sub
#End Region


    Public Sub AddReceipt(ByVal pTransactionLineID As Integer, ByVal pQty As Double, ByVal pPurchaseInvoiceID As Integer)
        ' Purpose : Add the given receipt line to the 
        '           PurchaseInvoiceItem record
        ' Inputs : transaction line id, quantity, purchase invoice id
        Dim lobjAccounts As DataSet
        ' The receipt line goes as @id and the quantity as @qty; the procedure runs as a scalar
        ' call and nothing is returned to the caller.
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_add_receipts", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pTransactionLineID)
        lobjDatabase.Add("@qty", pQty)
        lobjDatabase.Add("@PurchaseInvoiceID", pPurchaseInvoiceID)

        lobjAccounts = lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Returns the procedure's full dataset for one invoice rather than a single table.
    ''' </summary>
    Public Function GetPurchaseInvoiceItems(ByVal pintPurchaseInvoiceID As Integer) As DataSet
        ' Purpose : gets the list of items on a specific Purchase Invoice
        ' Inputs : Purchase Invoice id
        Dim lobjPurchaseInvoicesLines As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoice_getitems", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@PurchaseInvoiceID", pintPurchaseInvoiceID)

        lobjPurchaseInvoicesLines = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ' DataSetName becomes the root element name when the dataset is written as XML, so these
        ' three lookups produce PurchaseInvoiceItem, Receipts and Addition roots.
        lobjPurchaseInvoicesLines.DataSetName = "PurchaseInvoiceItem"
        GetPurchaseInvoiceItems = lobjPurchaseInvoicesLines

    End Function

    Public Function GetReceipt(ByVal pintSupplierID As Integer, Optional ByVal pintFacilityID As Integer = 0) As DataSet
        ' Purpose : gets the list of unallocated Receipts
        ' Inputs : Supplier id
        Dim lobjPurchaseInvoicesLines As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_get_receipts", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pintSupplierID)
        ' A facility ID of 0 or less sends no @FacilityID parameter, so the default of 0 leaves
        ' that parameter out entirely.
        If pintFacilityID > 0 Then
            lobjDatabase.Add("@FacilityID", pintFacilityID)
        End If

        lobjPurchaseInvoicesLines = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        lobjPurchaseInvoicesLines.DataSetName = "Receipts"
        GetReceipt = lobjPurchaseInvoicesLines

    End Function

    Public Function GetPurchaseInvoiceAdditions(ByVal pintSupplierID As Integer, ByVal pintFacilityID As Integer) As DataSet

        Dim lobjAdditions As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_get_additions", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pintSupplierID)
        ' Uses the same facility rule as GetReceipt, although here the signature requires a
        ' facility ID; pass 0 to omit it.
        If pintFacilityID > 0 Then
            lobjDatabase.Add("@FacilityID", pintFacilityID)
        End If

        lobjAdditions = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        lobjAdditions.DataSetName = "Addition"
        GetPurchaseInvoiceAdditions = lobjAdditions

    End Function

    Public Sub AddAddition(ByVal pAdditionID As Integer, ByVal pPurchaseInvoiceID As Integer, ByVal quantity As Double)

        Dim lobjAccounts As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseinvoiceitem_add_additions", _
        Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pAdditionID)
        lobjDatabase.Add("@qty", quantity)
        lobjDatabase.Add("@PurchaseInvoiceID", pPurchaseInvoiceID)
     
        lobjAccounts = lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

End Class
End Namespace
