' Customer business object that points the base class at customer, address and contact tables and
' at search, export, import and delete-by-id procedures. It adds an EDI reference uniqueness check
' and a lookup by EDI reference. It also extends the base GetByID by linking each address to its
' contacts through a DataRelation.
Imports System.Web
Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class Customer
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "Customer"
            MyBase.TableAlias2 = "Customer_Meta"
            MyBase.TableAlias3 = "Address"
            MyBase.TableAlias4 = "Address_Meta"
            MyBase.TableAlias5 = "Contact"
            MyBase.TableAlias6 = "Contact_Meta"
            MyBase.TableAliasSearch = "Customer"
            MyBase.StoredProcInsert = "p_obj_Customer_insert"
            MyBase.StoredProcUpdate = "p_obj_Customer_update"
            MyBase.StoredProcDelete = "p_obj_Customer_delete"
            MyBase.StoredProcSearch = "p_obj_Customer_search"
            MyBase.StoredProcGetByID = "p_obj_Customer_getbyid"
            MyBase.StoredProcExport = "p_obj_customer_export"
            MyBase.StoredProcImport = "p_obj_customer_import"
            MyBase.StoredProcDeleteByID = "p_obj_customer_deletebyid"

        End Sub
        ''' <summary>
        ''' Returns true if no objects have the same EDI Reference
        ''' </summary>
        ''' <param name="pCustomerID">The ID of the Customer currently being edited, or 0 if the Customer is being created.</param>
        ''' <param name="strEDIReference">The Customer EDI Xchange Reference being checked.</param>
        ''' <returns>Boolean</returns>
        Function UniqueEDIReference(ByVal pCustomerID As Integer, ByVal strEDIReference As String) As Boolean
            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_customer_unique_edireference", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@CustomerID", pCustomerID)
            objDatabase.Add("@EDIReference", strEDIReference)

            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)

            ' Uniqueness is read only from the row count of the first result set. Any row at all,
            ' whatever it holds, gives False, and zero rows gives True.
            If objDataSet.Tables(0).Rows.Count = 0 Then Return True Else Return False
        End Function

        ''' <summary>
        ''' Get the customer by EDI reference
        ''' </summary>
        Public Function GetByEDIReference(ByVal strEDIReference As String) As DataSet
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_customer_getbyedireference", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@EDIReference", strEDIReference)

            ' Returns the procedure's raw result without renaming its tables.
            Return objDatabase.Execute(Database.ResultType.DataSet, , True)

        End Function

        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet
            Dim objData As DataSet

            ' The base load must return tables named Address and Contact, the same strings set as
            ' TableAlias3 and TableAlias5, or the lookups below fail.
            objData = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)

            ' This overload of Relations.Add creates constraints. AddressID must be unique among
            ' Address rows, and each Contact's AddressID must match an Address row or be null.
            ' Otherwise the Add throws.
            objData.Relations.Add("Contact", objData.Tables("Address").Columns("AddressID"), objData.Tables("Contact").Columns("AddressID"))

            Return objData

        End Function
    End Class

End Namespace
