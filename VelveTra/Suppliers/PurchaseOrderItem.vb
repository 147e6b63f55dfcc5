' Manages purchase order lines through stored procedures. The constructor maps the line and
' addition tables with their metadata, blanks the rest and sets no search procedure. Three
' overridable lookups fetch supplier details for an item, roll references, and open order lines
' for exchange. Each lookup builds a Support.Database for one procedure, adds the user name and
' its filters, and returns the full dataset.
Imports System
Namespace Suppliers
''' <summary>
''' Represents the PurchaseOrderItem table in the database.
''' </summary>
Public Class PurchaseOrderItem
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "
#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the PurchaseOrderItem class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "PurchaseOrderItem"
        Me.TableAlias2 = "PurchaseOrderItem_Meta"
        Me.TableAlias3 = "Addition"
        Me.TableAlias4 = "Addition_Meta"
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAlias7 = ""
        Me.TableAlias8 = ""
        Me.TableAlias9 = ""
        Me.TableAlias10 = ""
        Me.TableAliasSearch = ""

        Me.StoredProcInsert = "p_obj_purchaseorderitem_insert"
        Me.StoredProcUpdate = "p_obj_purchaseorderitem_update"
        Me.StoredProcDelete = "p_obj_purchaseorderitem_delete"
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_purchaseorderitem_getbyid"

        Me.StoredProcDeleteByID = "p_obj_purchaseorderitem_deletebyid"
    End Sub
#End Region

    ''' <summary>
    ''' Looks up an item's supplier data and passes the exchange rate through to the procedure; the
    ''' dataset is named ItemSupplierObject, which becomes its XML root.
    ''' </summary>
    Public Overridable Function GetItemSupplier(ByVal tintItemID As Integer, ByVal tintSupplierID As Integer, ByVal pExchangeRate As Double) As DataSet

        Dim mobjDataset As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseorder_getitemsupplier", _
            Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", tintItemID)
        lobjDatabase.Add("@SupplierID", tintSupplierID)
        lobjDatabase.Add("@ExchangeRate", pExchangeRate)


        mobjDataset = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        mobjDataset.DataSetName = "ItemSupplierObject"
        GetItemSupplier = mobjDataset


    End Function

    ''' <summary>
    ''' Fetches roll references for an item from one supplier; the results are named RollDates.
    ''' </summary>
    Public Overridable Function GetRollReferences(ByVal tintItemID As Integer, ByVal tintSupplierID As Integer) As DataSet
        Dim mobjDataset As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_rollreference_getlist", Me.ConnectString, True)
        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@SupplierID", tintSupplierID)
        lobjDatabase.Add("@ItemID", tintItemID)
        mobjDataset = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        mobjDataset.DataSetName = "RollDates"
        GetRollReferences = mobjDataset

    End Function


    Public Overridable Function GetOpenOrderLinesForExchange(ByVal PurchaseOrderItemID As Integer, ByVal FacilityID As Integer, ByVal ItemID As Integer, ByVal Length As Double, ByVal Width As Double) As DataSet

        Dim lobjDatabase As New Support.Database("p_obj_purchaseorderitem_GetOpenOrderLinesForExchange", _
        Me.ConnectString, True)
        Dim mobjDataSet As DataSet

        ' These parameter names have no @ prefix, unlike the other helpers; both forms are passed
        ' unchanged to Support.Database.Add.
        lobjDatabase.Add("username", Me.UserName)
        ' A PurchaseOrderItemID of 0 or less omits that parameter, while facility, item, length
        ' and width are always sent.
        If PurchaseOrderItemID > 0 Then
            lobjDatabase.Add("PurchaseOrderItemID", PurchaseOrderItemID)
        End If
        lobjDatabase.Add("FacilityID", FacilityID)
        lobjDatabase.Add("ItemID", ItemID)
        lobjDatabase.Add("Length", Length)
        lobjDatabase.Add("Width", Width)


        mobjDataSet = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        ' The dataset is returned without renaming, so it keeps whatever name Support.Database
        ' gives it.
        GetOpenOrderLinesForExchange = mobjDataSet

    End Function


End Class
End Namespace
