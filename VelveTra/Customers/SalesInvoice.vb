' Sales invoice business object with three read methods. Creating an invoice is configured to run
' a sales-order-delivery procedure rather than an invoice-specific insert. The line read returns
' an item table and its metadata table. The contract-mark and QS analysis reads send the invoice
' ID and, only when a positive milestone is given, a schedule ID. The QS analysis read also sends
' a category DataSet as XML.
Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class SalesInvoice
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            DeleteMetadataOnSave = False
            MyBase.TableAlias1 = "SalesInvoice"
            MyBase.TableAlias2 = "SalesInvoice_Meta"
            MyBase.TableAlias3 = "SalesInvoiceItem"
            MyBase.TableAlias4 = "SalesInvoiceItem_Meta"
            MyBase.TableAliasSearch = "SalesInvoice"
            ' The insert procedure configured here is the delivery's create-invoice procedure, not
            ' one named for the invoice itself.
            MyBase.StoredProcInsert = "p_obj_salesorderdelivery_createinvoice"
            MyBase.StoredProcUpdate = "p_obj_SalesInvoice_update"
            MyBase.StoredProcDelete = "p_obj_SalesInvoice_delete"
            MyBase.StoredProcSearch = "p_obj_SalesInvoice_search"
            MyBase.StoredProcGetByID = "p_obj_SalesInvoice_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_SalesInvoice_deletebyid"

        End Sub

        Public Function GetSalesInvoiceLines(ByVal pSalesInvoiceID As Integer) As DataSet
            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_salesinvoice_getlines", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@SalesInvoiceID", pSalesInvoiceID)

            ' The first two result sets are renamed to the item table and its metadata table. A
            ' result with fewer than two tables makes Tables(1) throw.
            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objDataSet.Tables(0).TableName = "SalesInvoiceItem"
            objDataSet.Tables(1).TableName = "SalesInvoiceItem_Meta"

            Return objDataset
        End Function

        Public Function GetContractMarks(ByVal pContractID As Integer, ByVal pSalesInvoiceID As Integer, ByVal pMilestoneID As Integer) As DataSet
            Dim objDatabase As Database
            Dim objData As DataSet

            objDatabase = New Database("p_obj_salesinvoice_getcontractmarks", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ID", pContractID)
            objDatabase.Add("@SalesInvoiceID", pSalesInvoiceID)
            ' The schedule parameter is added only for a positive milestone ID. A value of 0 or
            ' below leaves it out of the call entirely.
            If pMilestoneID > 0 Then objDatabase.Add("@ContractInvoiceScheduleID", pMilestoneID)

            objData = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objData.Tables(0).TableName = "ContractMarks"
            Return objData

        End Function

        Function GetQSAnalysisMarks(ByVal pSalesInvoiceID As Integer, ByVal pQSAnalysisID As Integer, ByVal pQSAnalysisCategories As DataSet, ByVal pInvoiceMilestone As Integer) As DataSet
            Dim lobjDatabase As Database

            lobjDatabase = New Database("p_obj_salesinvoice_getqsanalysismarks", MyBase.ConnectString, True)
            lobjDatabase.Add("@username", MyBase.UserName)
            lobjDatabase.Add("@SalesInvoiceID", pSalesInvoiceID)
            lobjDatabase.Add("@QSAnalysisID", pQSAnalysisID)
            ' The category DataSet travels as XML text, with its DataSet and table names as the
            ' element names.
            lobjDatabase.Add("@QSAnalysisCategories", pQSAnalysisCategories.GetXml)
            If pInvoiceMilestone > 0 Then lobjDatabase.Add("@ContractInvoiceScheduleID", pInvoiceMilestone)

            ' The result sets come back with no renaming.
            Return CType(lobjDatabase.Execute(Database.ResultType.DataSet, , True), DataSet)
        End Function

    End Class

End Namespace
