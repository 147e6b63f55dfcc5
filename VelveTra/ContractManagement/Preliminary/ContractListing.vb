' Wraps the database procedures for preliminary contract listings, for loading listings,
' user-defined fields, staging CAD listings, importing an estimate and recalculating. Each method
' builds a Database object for one named stored procedure and passes the base object's UserName.
' The CAD methods also pass a SessionGUID string through to every procedure, and some send a
' DataSet as XML from GetXml. TableAlias1 is shared state: the user-field overrides switch it to
' "ContractPrelimListing" around each base call. GetBusinessObjectName also reports
' "ContractPrelimListing".
Imports System.Data
Imports System.XML
Imports VelveTra.Base
Imports VelveTra.Support
Imports VelveTra.Support.Database

Namespace ContractManagement.Preliminary
    Public Class ContractListing
        Inherits BaseBusinessObject

        ''' <summary>
        ''' Only the first two aliases are used, and the rest are set to empty strings. Unlike the
        ''' mark class, every standard procedure name is filled in, including search and
        ''' delete-by-id.
        ''' </summary>
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            ' Define Specific Variables
            TableAlias1 = "ContractListing"
            TableAlias2 = "ContractListing_Meta"
            TableAlias3 = ""
            TableAlias4 = ""
            TableAlias5 = ""
            TableAlias6 = ""
            TableAliasSearch = "ContractListing"

            StoredProcInsert = "p_obj_contract_prelimlisting_insert"
            StoredProcUpdate = "p_obj_contract_prelimlisting_update"
            StoredProcDelete = "p_obj_contract_prelimlisting_delete"
            StoredProcSearch = "p_obj_contract_prelimlisting_search"
            StoredProcGetByID = "p_obj_contract_prelimlisting_getbyid"
            StoredProcDeleteByID = "p_obj_contract_prelimlisting_delete_byid"

        End Sub
        ''' <summary>
        ''' Returns the listings under one contract listing id as a set named "ContractListings",
        ''' without the PrelimMark column.
        ''' </summary>
        Public Overridable Function GetListings(ByVal tintContractListingID As Integer) As DataSet

            Dim objDatabase As New Database("p_obj_contract_prelimlisting_get_listings", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", tintContractListingID)

            ' Store into the specified object
            Dim ds As DataSet = CType(objDatabase.Execute(Database.ResultType.DataSet), DataSet)

            ' Rename The Record A Little more related
            ds.DataSetName = "ContractListings"

            ' Delete some columns we dont require...
            If ds.Tables.Count > 0 Then
                ' Both checks guard the removal: an empty result or a first table without the
                ' column is returned as is.
                If ds.Tables(0).Columns.Contains("PrelimMark") Then
                    ds.Tables(0).Columns.Remove("PrelimMark")
                End If
            End If

            ' Return the data
            Return ds

        End Function
        ''' <summary>
        ''' Keyed by contract id. Only the DataSet name changes; its tables keep whatever names the
        ''' procedure gives them.
        ''' </summary>
        Public Overridable Function GetBatchListings(ByVal tintContractID As Integer) As DataSet

            Dim objDatabase As New Database("p_obj_contract_prelimlisting_get_batch_listing", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", tintContractID)

            ' Store into the specified object
            Dim ds As DataSet = CType(objDatabase.Execute(Database.ResultType.DataSet), DataSet)

            ' Rename The Record A Little more related
            ds.DataSetName = "ContractBatchListing"

            ' Return the data
            Return ds

        End Function
        Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As System.Data.DataSet
            ' The user-field getters switch TableAlias1 to "ContractPrelimListing" for the base
            ' call and set "ContractListing" back afterwards.
            TableAlias1 = "ContractPrelimListing"
            ' If the base call throws, the restore line is not reached and TableAlias1 keeps the
            ' value "ContractPrelimListing" for later calls on this object.
            GetUserFieldData = MyBase.GetUserFieldData(pIntID)
            TableAlias1 = "ContractListing"
        End Function

        Public Overrides Function GetUserFields() As System.Data.DataSet
            TableAlias1 = "ContractPrelimListing"
            GetUserFields = MyBase.GetUserFields()
            TableAlias1 = "ContractListing"
        End Function

        Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As System.Data.DataSet)
            TableAlias1 = "ContractPrelimListing"
            MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
            TableAlias1 = "ContractListing"
        End Sub

        Public Overrides Sub UpdateUserFields(ByVal objDataSet As System.Data.DataSet)
            TableAlias1 = "ContractPrelimListing"
            MyBase.UpdateUserFields(objDataSet)
            TableAlias1 = "ContractListing"
        End Sub

        ''' <summary>
        ''' Matches the alias the user-field overrides switch to, not TableAlias1's usual value.
        ''' </summary>
        Public Overrides ReadOnly Property GetBusinessObjectName() As String
            Get
                Return "ContractPrelimListing"
            End Get
        End Property

        ''' <summary>
        ''' Uses the alternate insert procedure with only a contract id, not StoredProcInsert, and
        ''' returns its scalar as an Integer.
        ''' </summary>
        Public Function Insert(ByVal tintContractID As Integer) As Integer
            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_insert_alt", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@UserName", UserName)
            objDatabase.Add("@ID", tintContractID)
            Return CType(objDatabase.Execute(Database.ResultType.Scalar), Integer)
        End Function

#Region "CAD Listing"
        ''' <summary>
        ''' Sends the DataSet's XML together with the contract, CAD interface and session to the
        ''' parse procedure.
        ''' </summary>
        Public Sub CADListingParse(ByVal tobjDataSet As DataSet, ByVal tnContractID As Integer, ByVal tnCadInterfaceID As Integer, ByVal SessionGUID As String)

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_parse", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@XML", tobjDataSet.GetXml)
            objDatabase.Add("@ContractID", tnContractID)
            objDatabase.Add("@cadinterfaceid", tnCadInterfaceID)
            objDatabase.Add("@SessionGUID", SessionGUID)
            ' The returned DataSet is assigned but not read.
            Dim XMLResult As DataSet = objDatabase.Execute()

        End Sub

        ''' <summary>
        ''' Names the three result tables by position, so the procedure must return at least three
        ''' tables in this order.
        ''' </summary>
        Public Function CADListingGet(ByVal tnContractID As Integer, ByVal SessionGUID As String) As Data.DataSet

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_get", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ID", tnContractID)
            objDatabase.Add("@SessionGUID", SessionGUID)
            Dim ds As DataSet = objDatabase.Execute()

            'Set the table names
            ds.Tables(0).TableName = "ContractPrelimCADListing"
            ds.Tables(1).TableName = "ContractPrelimCADListing_Meta"
            ds.Tables(2).TableName = "RecordTypeCounts"
            Return ds

        End Function

        Public Function CADListingGet(ByVal tnContractID As Integer, ByVal SessionGUID As String, ByVal pblnCountOnly As Boolean) As Integer

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_get", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ID", tnContractID)
            objDatabase.Add("@SessionGUID", SessionGUID)
            objDatabase.Add("@CountOnly", pblnCountOnly)
            Return CType(objDatabase.Execute(Database.ResultType.Scalar), Integer)

        End Function

        Public Sub CADListingDelete(ByVal tnContractListingID As Integer, ByVal SessionGUID As String, Optional ByVal tblnNewRecord As Boolean = False)

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_delete", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ID", tnContractListingID)
            objDatabase.Add("@New", tblnNewRecord)
            objDatabase.Add("@SessionGUID", SessionGUID)
            Dim XMLResult As DataSet = objDatabase.Execute()

        End Sub

        ''' <summary>
        ''' Passed ByRef, but this method only reads the DataSet through GetXml and never assigns
        ''' it.
        ''' </summary>
        Public Sub CADListingRevalidateMarks(ByVal pintContractID As Integer, ByVal SessionGUID As String, ByRef pobjDataSet As DataSet, ByVal pblnUserRevalidate As Boolean)

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_revalidatemark", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@XML", pobjDataSet.GetXml)
            objDatabase.Add("@contractid", pintContractID)
            objDatabase.Add("@UserRevalidate", pblnUserRevalidate)
            objDatabase.Add("@SessionGUID", SessionGUID)
            objDatabase.Execute()

        End Sub

        ''' <summary>
        ''' Sends the listing XML along with an auto-marking id and an Integer invalid-marks flag.
        ''' The DataSet is passed ByRef but only read.
        ''' </summary>
        Public Sub CADListingAutoMark(ByRef tobjDataSet As DataSet, ByVal tnAutoMarkingID As Integer, ByVal SessionGUID As String, ByVal tnInvalidMarksOnly As Integer)

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_automark", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@XML", tobjDataSet.GetXml)
            objDatabase.Add("@AutoMarking", tnAutoMarkingID)
            objDatabase.Add("@InvalidMarksOnly", tnInvalidMarksOnly)
            objDatabase.Add("@SessionGUID", SessionGUID)
            objDatabase.Execute()

        End Sub

        ''' <summary>
        ''' Sends the contract, session and three options, but not pobjDataSet. It returns the
        ''' scalar as an Integer.
        ''' </summary>
        Public Function CADListingLoad(ByVal pintContractID As Integer, ByVal SessionGUID As String, ByRef pobjDataSet As DataSet, Optional ByVal pintPersistCrossReferences As Integer = 1, Optional ByVal pintIgnoreInvalidMarks As Integer = 0, Optional ByVal pintAutoRelease As Integer = -1) As Integer

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_cadlisting_load", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ContractID", pintContractID)
            objDatabase.Add("@PersistCrossReferences", pintPersistCrossReferences)
            objDatabase.Add("@IgnoreInvalidMarks", pintIgnoreInvalidMarks)
            ' The defaults send PersistCrossReferences 1, IgnoreInvalidMarks 0 and AutoRelease -1
            ' when the caller omits them.
            objDatabase.Add("@AutoRelease", pintAutoRelease)
            objDatabase.Add("@SessionGUID", SessionGUID)
            Return CType(objDatabase.Execute(Database.ResultType.Scalar), Integer)

        End Function
#End Region

#Region "Estimate Import"
        ''' <summary>
        ''' Imports one estimate into a contract listing, using the given phase, list and
        ''' auto-marking id. The fittings flag is passed as a Boolean.
        ''' </summary>
        Public Sub ImportEstimate(ByVal tintContractListingID As Integer, ByVal tintEstimateID As Integer, ByVal tintPhaseID As Integer, ByVal tintListID As Integer, ByVal tintAutoMarking As Integer, ByVal tintFittings As Boolean)

            ' Define Database Object
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_import_estimate", ConnectString)

            ' Setup and execute parameters
            objDatabase.Add("@UserName", UserName)
            objDatabase.Add("@ID", tintContractListingID)
            objDatabase.Add("@estimateid ", tintEstimateID)
            objDatabase.Add("@phaseid", tintPhaseID)
            objDatabase.Add("@listid", tintListID)
            objDatabase.Add("@automarking", tintAutoMarking)
            ' CInt of a Boolean gives -1 for True and 0 for False, so Math.Abs sends 1 or 0.
            objDatabase.Add("@fittings", Math.Abs(CInt(tintFittings)))
            objDatabase.Execute(Database.ResultType.Scalar)

        End Sub
#End Region

        ''' <summary>
        ''' Runs the calculate procedure for one contract listing and discards its scalar result.
        ''' </summary>
        Public Sub Calculate(ByVal tintContractListingID As Integer)
            Dim objDatabase As New Database("p_obj_contract_prelimlisting_calculate", ConnectString)
            objDatabase.Add("@UserName", UserName)
            objDatabase.Add("@ID", tintContractListingID)
            objDatabase.Execute(Database.ResultType.Scalar)
        End Sub

    End Class
End Namespace
