' Manages customer contract listings and their CAD import steps through stored procedures, on top
' of the base business object. Standard create, update, delete, search and get-by-ID work uses the
' procedure names set in the constructor. The user field overrides temporarily point TableAlias1
' at CustomerListing, matching the name reported by GetBusinessObjectName. The CAD listing methods
' send the caller's SessionGUID with each parse, get, delete, revalidate, auto-mark and load call,
' and most pass their DataSets to the server as XML.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement.Customer


Public Class ContractListing
    Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractListing"
        Me.TableAlias2 = "ContractListing_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "ContractListing"
        Me.StoredProcInsert = "p_obj_customer_listing_insert"
        Me.StoredProcUpdate = "p_obj_customer_listing_update"
        Me.StoredProcDelete = "p_obj_customer_listing_delete"
        Me.StoredProcSearch = "p_obj_customer_listing_search"
        Me.StoredProcGetByID = "p_obj_customer_listing_getbyid"
        Me.StoredProcDeleteByID = "p_obj_customer_listing_delete_byid"
    End Sub

    ''' <summary>
    ''' The result's DataSetName is fixed to ContractListings, whatever the procedure returns.
    ''' </summary>
    Public Overridable Function GetListings(ByVal tintContractListingID As Integer) As DataSet
        Dim om As Database = New Database("p_obj_customer_listing_get_listings", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@id", tintContractListingID)
        GetListings = om.Execute(Database.ResultType.DataSet, False, True)
        GetListings.DataSetName = "ContractListings"
    End Function

    ''' <summary>
    ''' The ID sent here is a contract ID, not a listing ID, and the result is named
    ''' ContractBatchListing.
    ''' </summary>
    Public Overridable Function GetBatchListings(ByVal tintContractID As Integer) As DataSet
        Dim om As Database = New Database("p_obj_customer_listing_get_batch_listing", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@id", tintContractID)
        GetBatchListings = om.Execute(Database.ResultType.DataSet, False, True)
        GetBatchListings.DataSetName = "ContractBatchListing"
    End Function

    ''' <summary>
    ''' TableAlias1 is switched to CustomerListing only for the base call, so user field data is
    ''' stored under that alias, and is then set back. The same swap is used by the three user field
    ''' methods below.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
        TableAlias1 = "CustomerListing"
        GetUserFieldData = MyBase.GetUserFieldData(pIntID)
        TableAlias1 = "ContractListing"
    End Function

    Public Overrides Function GetUserFields() As DataSet
        TableAlias1 = "CustomerListing"
        GetUserFields = MyBase.GetUserFields
        TableAlias1 = "ContractListing"
    End Function

    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
        Me.TableAlias1 = "CustomerListing"
        MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
        TableAlias1 = "ContractListing"
    End Sub

    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
        TableAlias1 = "CustomerListing"
        MyBase.UpdateUserFields(objDataSet)
        TableAlias1 = "ContractListing"
    End Sub


    ''' <summary>
    ''' Reports CustomerListing rather than the ContractListing table alias, matching the alias used
    ''' for user fields.
    ''' </summary>
    Public Overrides ReadOnly Property GetBusinessObjectName() As String
        Get
            'Return the actual object name
            Return "CustomerListing"
        End Get
    End Property

    ''' <summary>
    ''' Creates a listing for the given contract through a separate procedure from StoredProcInsert,
    ''' and returns the new value as an Integer via CInt.
    ''' </summary>
    Public Function Insert(ByVal tintContractID As Integer) As Integer
        Dim om As Database = New Database("p_obj_customer_listing_insert_alt", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@ID", tintContractID)

        Insert = CInt(om.Execute(Database.ResultType.Scalar, False, True))
    End Function

    ''' <summary>
    ''' Creates a contract for a customer, optionally tied to an EDI file, and returns the scalar
    ''' result as an Integer.
    ''' </summary>
    Public Function ContractInsert(ByVal intCustomerID As Integer, ByVal intEDIFileID As Integer) As Integer
        Dim om As Database = New Database("p_obj_customer_listing_contract_insert", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@CustomerID", intCustomerID)
        om.Add("@EDIFileID", intEDIFileID)
        ContractInsert = CInt(om.Execute(Database.ResultType.Scalar, False, True))
    End Function

    ''' <summary>
    ''' Sends the whole caller DataSet as XML for parsing against the contract and CAD interface.
    ''' The returned DataSet is not passed back to the caller.
    ''' </summary>
    Public Sub CADListingParse(ByVal tobjDataSet As DataSet, ByVal tnContractID As Integer, ByVal tnCadInterfaceID As Integer, ByVal SessionGUID As String)
        Dim om As Database
        Dim objDataSet As DataSet

        om = New Database("p_obj_customer_listing_cadlisting_parse", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@XML", tobjDataSet.GetXml)
        om.Add("@ContractID", tnContractID)
        om.Add("@cadinterfaceid", tnCadInterfaceID)
        om.Add("@SessionGUID", SessionGUID)
        objDataSet = om.Execute(Database.ResultType.DataSet, False, True)
    End Sub

    Public Function CADListingGet(ByVal tnContractID As Integer, ByVal SessionGUID As String) As DataSet
        Dim om As Database

        om = New Database("p_obj_customer_listing_cadlisting_get", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@ID", tnContractID)
        om.Add("@SessionGUID", SessionGUID)
        CADListingGet = om.Execute(Database.ResultType.DataSet, False, True)

        CADListingGet.Tables.Item(0).TableName = "ContractPrelimCADListing"
        CADListingGet.Tables.Item(1).TableName = "ContractPrelimCADListing_Meta"
        CADListingGet.Tables.Item(2).TableName = "RecordTypeCounts"

    End Function

    Public Function CADListingGet(ByVal tnContractID As Integer, ByVal pblnCountOnly As Boolean, ByVal SessionGUID As String) As Integer
        Dim om As Database

        om = New Database("p_obj_customer_listing_cadlisting_get", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@ID", tnContractID)
        om.Add("@CountOnly", pblnCountOnly)
        om.Add("@SessionGUID", SessionGUID)
        CADListingGet = CInt(om.Execute(Database.ResultType.Scalar, False, True))

    End Function

    ''' <summary>
    ''' The optional flag and contract ID default to False and 0 and are always sent.
    ''' </summary>
    Public Sub CADListingDelete(ByVal tnContractListingID As Integer, ByVal SessionGUID As String, Optional ByVal tblnNewRecord As Boolean = False, Optional ByVal pintContractID As Integer = 0)
        Dim om As Database
        Dim objDataSet As DataSet

        om = New Database("p_obj_customer_listing_cadlisting_delete", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@ID", tnContractListingID)
        om.Add("@New", tblnNewRecord)
        om.Add("@ContractID", pintContractID)
        om.Add("@SessionGUID", SessionGUID)
        objDataSet = om.Execute(Database.ResultType.DataSet, False, True)

    End Sub

    ''' <summary>
    ''' Only the XML of pobjDataSet is sent; the method does not assign the ByRef argument.
    ''' </summary>
    Public Sub CADListingRevalidateMarks(ByVal pintContractID As Integer, ByRef pobjDataSet As DataSet, ByVal pblnUserRevalidate As Boolean, ByVal SessionGUID As String)
        Dim objDB As New Database("p_obj_customer_listing_cadlisting_revalidatemark", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@XML", pobjDataSet.GetXml)
        objDB.Add("@contractid", pintContractID)
        objDB.Add("@UserRevalidate", pblnUserRevalidate)
        objDB.Add("@SessionGUID", SessionGUID)
        objDB.Execute(Database.ResultType.DataSet, False, True)
    End Sub

    Public Sub CADListingPerformPlateLogic(ByVal tnContractID As Integer)
        Dim om As Database
        om = New Database("p_obj_contract_prelimlisting_cadlisting_plate_logic", Me.ConnectString, True)
        om.Add("@username", Me.UserName)
        om.Add("@ID", tnContractID)
        om.Execute(Database.ResultType.DataSet, False, True)
    End Sub

    ''' <summary>
    ''' tnInvalidMarksOnly defaults to 0 and is sent as an integer, not a Boolean.
    ''' </summary>
    Public Sub CADListingAutoMark(ByRef tobjDataSet As DataSet, ByVal tnAutoMarkingID As Integer, ByVal SessionGUID As String, Optional ByVal tnInvalidMarksOnly As Integer = 0)
        Dim objDB As Database

        objDB = New Database("p_obj_customer_listing_cadlisting_automark", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@XML", tobjDataSet.GetXml)
        objDB.Add("@AutoMarking", tnAutoMarkingID)
        objDB.Add("@InvalidMarksOnly", tnInvalidMarksOnly)
        objDB.Add("@SessionGUID", SessionGUID)
        objDB.Execute(Database.ResultType.DataSet, False, True)
    End Sub

    ''' <summary>
    ''' The optional arguments are sent as integers with defaults 1, 0 and 0. The value returned is
    ''' the scalar result converted with CInt.
    ''' </summary>
    Public Function CADListingLoad(ByVal pintContractID As Integer, ByRef pobjDataSet As DataSet, ByVal SessionGUID As String, Optional ByVal pintPersistCrossReferences As Integer = 1, Optional ByVal pintIgnoreInvalidMarks As Integer = 0, Optional ByVal pintEDIFileID As Integer = 0) As Integer
        Dim objDB As Database

        objDB = New Database("p_obj_customer_listing_cadlisting_load", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@ContractID", pintContractID)
        objDB.Add("@PersistCrossReferences", pintPersistCrossReferences)
        objDB.Add("@IgnoreInvalidMarks", pintIgnoreInvalidMarks)
        objDB.Add("@EDIFileID", pintEDIFileID)
        objDB.Add("@SessionGUID", SessionGUID)
        CADListingLoad = CInt(objDB.Execute(Database.ResultType.Scalar, False, True))
    End Function


    ''' <summary>
    ''' Triggers a server-side calculation for one listing and ignores its scalar result.
    ''' </summary>
    Public Sub Calculate(ByVal tintContractListingID As Integer)
        Dim om As Database = New Database("p_obj_customer_listing_calculate", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@ID", tintContractListingID)
        om.Execute(Database.ResultType.Scalar, False, True)
    End Sub

End Class

End Namespace
