' Wraps roll references. The constructor registers the reference, item and line tables and the
' roll reference stored procedures. The two methods search a supplier's items and fetch roll
' references for nesting, each renaming the first result table only when one comes back.
Option Explicit On
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Suppliers
    Public Class RollReference
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'setup our business object specific information

            TableAlias1 = "RollReference"
            TableAlias2 = "RollReference_Meta"
            TableAlias3 = "RollReferenceItem"
            TableAlias4 = "RollReferenceItem_Meta"
            TableAlias5 = "RollReferenceLine"
            TableAlias6 = "RollReferenceLine_Meta"
            TableAliasSearch = "RollReferenceSearch"

            StoredProcInsert = "p_obj_rollreference_insert"
            StoredProcUpdate = "p_obj_rollreference_update"
            StoredProcDelete = "p_obj_rollreference_delete"
            StoredProcSearch = "p_obj_rollreference_search"
            StoredProcGetByID = "p_obj_rollreference_getbyid"
            StoredProcDeleteByID = "p_obj_rollreference_deletebyid"

        End Sub

#Region "Business specific methods"

        ''' <summary>
        ''' Every argument is passed to the search unchanged, including a rows value of 0.
        ''' </summary>
        Function GetSupplierItems(ByVal rows As Integer, ByVal SupplierID As Integer, ByVal ItemName As String, ByVal sectiontype As Integer, ByVal SectionSize As String, ByVal itemid As Integer) As DataSet
            Dim objDB As New Database("p_obj_ItemSupplier_Search", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@rows", rows)
            objDB.Add("@id", SupplierID)
            objDB.Add("@name", ItemName)
            objDB.Add("@P1", sectiontype)
            objDB.Add("@P2", SectionSize)
            objDB.Add("@P3", itemid)

            Dim objDataSet As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            ' When the procedure returns no result set, the data set comes back with no tables and
            ' no rename is attempted.
            If objDataSet.Tables.Count <> 0 Then
                objDataSet.Tables(0).TableName = "SUPPLIERITEMS"
            End If
            Return objDataSet
        End Function

        ''' <summary>
        ''' Sends the passed roll references as XML and returns the matching nesting data, with the
        ''' first table named RollingReferences.
        ''' </summary>
        Function GetForNesting(ByVal RollReferences As DataSet, Optional ByVal GetRollRef As Byte = 0) As DataSet
            'Get the rollrefereces for nesting in inhouseprocess
            'GetRollRef to get the table name

            'Code begin

            Dim objDB As New Database("p_obj_rollreference_get_for_nesting", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@xml", RollReferences.GetXml())
            ' A GetRollRef of 0 omits the parameter; any value from 1 to 255 is sent.
            If GetRollRef > 0 Then
                objDB.Add("@GetRollRef", GetRollRef)
            End If
            Dim objDataSet As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            If objDataSet.Tables.Count <> 0 Then
                objDataSet.Tables(0).TableName = "RollingReferences"
            End If
            Return objDataSet

            'Code end

        End Function
#End Region 'Business specific methods

    End Class
End Namespace
