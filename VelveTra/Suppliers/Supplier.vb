' Wraps suppliers. The constructor registers the supplier, address and contact tables and the
' supplier stored procedures, including export and import. The methods are separate lookups by
' stored procedure: a supplier list, three uniqueness checks for EDI references, and lookups by
' EDI email or reference. GetByID extends the inherited load with an address-to-contact relation.
Option Explicit On
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Collections.Generic

Namespace Suppliers
    Public Class Supplier
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'setup our business object specific information

            TableAlias1 = "Supplier"
            TableAlias2 = "Supplier_Meta"
            TableAlias3 = "Address"
            TableAlias4 = "Address_Meta"
            TableAlias5 = "Contact"
            TableAlias6 = "Contact_Meta"
            TableAliasSearch = "Supplier"

            StoredProcInsert = "p_obj_Supplier_insert"
            StoredProcUpdate = "p_obj_Supplier_update"
            StoredProcDelete = "p_obj_Supplier_delete"
            StoredProcSearch = "p_obj_Supplier_search"
            StoredProcGetByID = "p_obj_Supplier_getbyid"
            StoredProcExport = "p_obj_Supplier_export"
            StoredProcImport = "p_obj_Supplier_import"
            StoredProcDeleteByID = "p_obj_supplier_deletebyid"

        End Sub

#Region "Business specific methods"

        Public Function GetSuppliersList() As DataSet
            'Get all Supplier list Name in the Lookup

            Dim objDB As New Database("p_obj_lookup_search", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@rows", 0)
            objDB.Add("@name", "SUPPLIER")

            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            If objDataSet.Tables.Count <> 0 Then
                objDataSet.Tables(0).TableName = "SUPPLIERS"
            End If
            Return objDataSet

            'Code End

        End Function

        ''' <summary>
        ''' Returns True when the procedure's first result set has no rows. For example, any
        ''' returned row means the reference is already in use and the result is False. The
        ''' procedure must return at least one result set, or Tables(0) throws.
        ''' </summary>
        Public Function UniqueEDIReference(ByVal SupplierID As Integer, ByVal strEDIReference As String) As Boolean
            'Added function to check unique EDI Reference for Supplier

            'Code begin
            Dim objDB As New Database("p_obj_supplier_unique_edireference", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@SupplierID", SupplierID)
            objDB.Add("@EDIReference", strEDIReference)

            Dim objDS As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)

            If objDS.Tables(0).Rows.Count = 0 Then
                UniqueEDIReference = True
            Else
                UniqueEDIReference = False
            End If
            'Code end
        End Function

        ''' <summary>
        ''' Same rule as UniqueEDIReference, but run against roll reference EDI references: an empty
        ''' first table gives True.
        ''' </summary>
        Public Function UniqueRollRefEDIReference(ByVal SupplierID As Integer, ByVal strEDIReference As String) As Boolean
            'Added function to check unique EDI Reference against rollrefernce for Supplier

            'Code begin
            Dim objDB As New Database("p_obj_supplier_unique_rollrefedireference", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@SupplierID", SupplierID)
            objDB.Add("@EDIReference", strEDIReference)

            Dim objDS As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)

            If objDS.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
            'Code end
        End Function


        Public Function UniquePOEDIReference(ByVal SupplierID As Integer, ByVal strEDIReference As String, ByVal bImport As Boolean) As Boolean
            'Added function to check unique EDI Reference for Supplier in Purchase order

            'Code begin
            Dim objDB As New Database("p_obj_supplier_unique_purchaseorderedireference", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@SupplierID", SupplierID)
            objDB.Add("@EDIReference", strEDIReference)
            objDB.Add("@Return", bImport)

            Dim objDS As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)

            If objDS.Tables(0).Rows.Count = 0 Then
                UniquePOEDIReference = True
            Else
                UniquePOEDIReference = False
            End If
            'Code end
        End Function

        ''' <summary>
        ''' Returns the procedure's data set as it is, with no table renaming.
        ''' </summary>
        Public Function GetByRollReferenceEDIEmail(ByVal strEmail As String) As DataSet
            'Added function to get the Supplier by Email

            'Code begin
            Dim objDB As New Database("p_obj_supplier_getbyrollreference_ediemail", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@Email", strEmail)

            Return CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            'Code end
        End Function

        Public Function GetByPurchaseOrderEDIEmail(ByVal strEmail As String) As DataSet
            'Added function to get the Supplier by Email

            'Code begin
            Dim objDB As New Database("p_obj_supplier_getbypurchaseorder_ediemail", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@Email", strEmail)

            Return CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            'Code end
        End Function

        ''' <summary>
        ''' Returns the Name column of the first row. If no row comes back, Rows(0) throws. A DBNull
        ''' name cannot convert to String.
        ''' </summary>
        Public Function GetByEDIReference(ByVal strEDIReference As String) As String
            'Added function to get the Supplier by EDI Reference

            'Code begin
            Dim objDB As New Database("p_obj_supplier_getbyedireference", ConnectString, True)
            objDB.Add("@UserName", UserName)
            objDB.Add("@EDIReference", strEDIReference)

            Dim objDS As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)

            Return objDS.Tables(0).Rows(0)("Name")
            'Code end
        End Function

        ''' <summary>
        ''' Loads the supplier through the inherited GetByID and adds a Contact relation from
        ''' Address.AddressID to Contact.AddressID. Relations.Add creates constraints by default, so
        ''' duplicate address IDs or a contact whose AddressID matches no address make it throw.
        ''' </summary>
        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet

            Dim objDataSet As DataSet
            objDataSet = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)

            objDataSet.Relations.Add("Contact", objDataSet.Tables("Address").Columns("AddressID"), objDataSet.Tables("Contact").Columns("AddressID"))

            Return objDataSet
        End Function
#End Region

    End Class
End Namespace
