' Sales invoice line business object. InsertMarks sends a DataSet of contract marks as XML,
' together with the target invoice ID, to a procedure that inserts contract marks for that
' invoice.
Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class SalesInvoiceItem
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "SalesInvoiceItem"
            MyBase.TableAlias2 = "SalesInvoiceItem_Meta"
            MyBase.TableAliasSearch = "SalesInvoiceItem"
            MyBase.StoredProcInsert = "p_obj_SalesInvoiceItem_insert"
            MyBase.StoredProcUpdate = "p_obj_SalesInvoiceItem_update"
            MyBase.StoredProcDelete = "p_obj_SalesInvoiceItem_delete"
            MyBase.StoredProcSearch = ""
            MyBase.StoredProcGetByID = "p_obj_SalesInvoiceItem_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_SalesInvoiceItem_deletebyid"

        End Sub

        Public Sub InsertMarks(ByVal pXML As DataSet, ByVal pSalesInvoiceID As Integer)
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesinvoice_insertcontractmarks", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@XML", pXML.GetXml)
            objDatabase.Add("@SalesInvoiceID", pSalesInvoiceID)

            ' Run as a scalar call whose result is discarded, so the caller gets nothing back.
            objDatabase.Execute(Database.ResultType.Scalar, , True)

        End Sub

    End Class

End Namespace
