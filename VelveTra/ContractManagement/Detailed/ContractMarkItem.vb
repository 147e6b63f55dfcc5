Imports Microsoft.VisualBasic
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data
Imports System.Xml

Namespace ContractManagement.Detailed
    ''' <summary>
    ''' Data access for mark items in a detailed listing. It mirrors ContractMark, but its GUID and
    ''' ListingType value apply to items.
    ''' </summary>
    Public Class ContractMarkItem
        Inherits BaseBusinessObject

        ''' <summary>
        ''' Guid.Empty means no filter. A set value persists on the instance for all later GetByID
        ''' calls.
        ''' </summary>
        Private m_MarkItemGUID As Guid = Guid.Empty
        ''' <summary>
        ''' Provides data access for mark items in a detailed listing by calling named stored
        ''' procedures with the instance's UserName and ConnectString. The constructor fills the
        ''' procedure and table alias names that GetByID reads, while the other methods name their
        ''' procedures directly. MarkItemGUID must be set before GetByID for the GUID to be sent,
        ''' and it keeps applying to every later call until it is reset to Guid.Empty.
        ''' </summary>
        Public Property MarkItemGUID() As Guid
            Get
                Return m_MarkItemGUID
            End Get
            Set(ByVal value As Guid)
                m_MarkItemGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Only TableAlias1 to TableAlias4 are set here, so the GetByID result is named from four
        ''' aliases, not the six that ContractMark uses.
        ''' </summary>
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            ' Define Specific Variables
            TableAlias1 = "ContractMarkItem"
            TableAlias2 = "ContractMarkItem_Meta"
            TableAlias3 = "ContractRevision"
            TableAlias4 = "ContractRevision_Meta"
            TableAliasSearch = "ContractMarkItem"

            StoredProcInsert = "p_obj_contract_detailedlisting_markitem_insert"
            StoredProcUpdate = "p_obj_contract_detailedlisting_markitem_update"
            StoredProcDelete = "p_obj_contract_detailedlisting_markitem_delete"
            StoredProcDeleteByID = "p_obj_contract_detailedlisting_markitem_deletebyid"
            StoredProcSearch = ""
            StoredProcGetByID = "p_obj_contract_detailedlisting_markitem_getbyid"
        End Sub

        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As System.Data.DataSet
            ' An empty procedure name throws here, before any Database object is created.
            If StoredProcGetByID = "" Then
                Throw New Exception("This object does not support GetByID functionality")
            End If

            ' Set the user name
            If strRunAsUser = "" Then
                ' With the default argument, GetByID(42) sends @username as this instance's
                ' UserName and @id as 42.
                strRunAsUser = UserName
            End If

            ' Setup database object
            Dim objDatabase As New Database(StoredProcGetByID, ConnectString)

            ' Setup parameters and execute
            objDatabase.Add("@username", strRunAsUser)
            objDatabase.Add("@id", tintEntityID)
            ' While the GUID is Guid.Empty, the @MarkItemGUID parameter is left out entirely
            ' rather than sent empty.
            If m_MarkItemGUID <> Guid.Empty Then
                objDatabase.Add("@MarkItemGUID", m_MarkItemGUID)
            End If

            ' When the flag is False, @CancelRecentlyUsed is omitted rather than sent as 0.
            If tblnCancelRecentlyUsed = True Then
                objDatabase.Add("@CancelRecentlyUsed", 1)
            End If

            Dim ds As DataSet = CType(objDatabase.Execute(Database.ResultType.DataSet), DataSet)
            ' The name becomes "ContractMarkItemObject" and is set before RenameDataTables runs on
            ' the dataset.
            ds.DataSetName = TableAlias1 & "Object"
            RenameDataTables(ds)
            Return ds

        End Function

#Region " MarkItem Specific "
        ''' <summary>
        ''' The returned dataset is used to check whether a mark item already exists for the
        ''' contract item.
        ''' </summary>
        Function GetExistingMarkItem(ByVal pintContractItemID As Integer) As DataSet

            ' The dataset comes straight from the procedure, with no table renaming or relations
            ' added.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_markitem_check_exists", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ContractItemID", pintContractItemID)
            Return objDatabase.Execute()

        End Function
        Public Function GetContractItems(ByVal pintContractListingID As Integer, ByVal pintItemTypeID As Int16) As DataSet

            ' @id carries the contract listing ID here, not a mark item ID, and the item type is
            ' sent as a 16-bit value.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_get_contractitems", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintContractListingID)
            objDatabase.Add("@ItemTypeID", pintItemTypeID)
            Return objDatabase.Execute()

        End Function
        ''' <summary>
        ''' Same parameters as GetContractItems but a different procedure, so the two result shapes
        ''' can differ.
        ''' </summary>
        Public Function GetContractItemsProdCon(ByVal pintContractListingID As Integer, ByVal pintItemTypeID As Int16) As DataSet

            Dim objDatabase As New Database("p_obj_contract_detailedlisting_get_contractitems_prodcon", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintContractListingID)
            objDatabase.Add("@ItemTypeID", pintItemTypeID)
            Return objDatabase.Execute()

        End Function
        'Will hold the Mark Items
        Sub HoldMarkItem(ByVal pintMarkItemID As Integer, ByVal pstrNotes As String)
            ' The notes are sent as @OnHoldNotes, and nothing is returned to the caller.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_markitem_hold", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintMarkItemID)
            objDatabase.Add("@OnHoldNotes", pstrNotes)
            objDatabase.Execute()
        End Sub
        'Will unhold the Mark Items
        Sub UnHoldMarkItem(ByVal pintMarkItemID As Integer)
            ' Unholding takes only the ID; no notes are sent.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_markitem_unhold", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintMarkItemID)
            objDatabase.Execute()
        End Sub
        Function BlackFlagMarkItem(ByVal ContractListingID As Integer, ByVal MarkItemGUIDS As Data.DataSet) As Boolean
            ' This is the same procedure that ContractMark.BlackFlagMark calls, so only
            ' @ListingType tells the two callers apart.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_blackflag", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ContractListingID", ContractListingID)
            ' Items pass 3 to the procedure that marks use with 2.
            objDatabase.Add("@ListingType", 3)
            ' GetXml turns the whole dataset, every table and row, into one XML string, which the
            ' procedure reads for the GUIDs.
            objDatabase.Add("@GUIDXML", MarkItemGUIDS.GetXml)
            ' Same negation as BlackFlagMark. Only a False or bitwise -1 scalar gives False.
            Return CBool(Not objDatabase.Execute(Database.ResultType.Scalar))
        End Function
        Public Sub BatchUpdate(ByVal pobjDataSet As System.Data.DataSet, ByVal pIgnoreForProcurement As Byte, ByVal pBatckFlush As Integer, ByVal pCreateProductionWorkOrder As Integer, ByVal pApplyToAllMarkItems As Byte, ByVal pstrNotes As String, ByVal pblnAppendNotes As Boolean, ByVal pstrPaintFinish As String, ByVal pintBundleID As Integer)

            'Define the object
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_markitem_batchupdate", ConnectString)

            'Set the Parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@XML", pobjDataSet.GetXml)
            objDatabase.Add("@IgnoreForProcurement", pIgnoreForProcurement)
            ' The parameter named pBatckFlush is sent as @BackFlush.
            objDatabase.Add("@BackFlush", pBatckFlush)
            objDatabase.Add("@CreateProductionWorkOrder", pCreateProductionWorkOrder)
            ' The Byte flags are passed through as given, with no check that they are 0 or 1.
            objDatabase.Add("@ApplyToAllMarkItems", pApplyToAllMarkItems)
            objDatabase.Add("@Notes", pstrNotes)
            objDatabase.Add("@AppendNotes", pblnAppendNotes)
            objDatabase.Add("@PaintFinish", pstrPaintFinish)
            ' Unlike ContractMark.BatchUpdate, no @ContractMarkPhaseLotID or @UpdateMarkChildren
            ' is sent.
            objDatabase.Add("@ContractBundleID", pintBundleID)

            'Execute the database command
            objDatabase.Execute(Database.ResultType.Scalar)

        End Sub
#End Region

    End Class
End Namespace
