Imports VelveTra.Base
Imports VelveTra.Support


Namespace ContractManagement
''' <summary>
''' All functions relating to database connections and communication for CotrancManualCuttingController
''' </summary>
''' <remarks></remarks>
Public Class ContractManualCutting
    Inherits BaseBusinessObject

    ''' <summary>
    ''' Sets constructor parameters
    ''' </summary>
    ''' <param name="tstrUserName">User name</param>
    ''' <param name="tstrConnectString">DB connection string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' Every alias and standard procedure name is empty; each method below names its own
        ' procedure directly.
        Me.TableAlias1 = ""
        Me.TableAlias2 = ""
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""

        Me.TableAliasSearch = ""

        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = ""

    End Sub

    ''' <summary>
    ''' Gets all details to screen a nest result 
    ''' </summary>
    ''' <param name="pSource">View client is coming from - estimate listing, prelim listing, etc</param>
    ''' <param name="pID">The unique identifier in the DB</param>
    ''' <param name="pItemID">Group - item id</param>
    ''' <param name="pDataset">Group Dataset - list of group info for manual session items</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <param name="pSessionID"></param>
    ''' <returns>Dataset - with list of manual cut results, allocation results etc</returns>
    ''' <remarks></remarks>
    Public Overloads Function GetByID(ByVal pSource As enuNestSourceType, _
                            ByVal pID As Integer, ByVal pItemID As Integer, _
                            ByVal pDataset As DataSet, ByVal pMode As Integer, Optional ByVal pSessionID As String = Nothing) As DataSet

        ' Whatever the source, the same procedure runs; pSource only changes @IsDetailed.
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_getbyid", Me.ConnectString)
        Dim lobjDataset As DataSet

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@id", pID)
        lobjDatabase.Add("@ItemID", pItemID)
        ' @SessionID is omitted only for Nothing; an empty string is still sent.
        If pSessionID IsNot Nothing Then lobjDatabase.Add("@SessionID", pSessionID)
        ' pDataset must not be Nothing, or GetXml throws before the call.
        lobjDatabase.Add("@XML", pDataset.GetXml)
        ' Only DetailListing sends 1; EstimateListing and PrelimListing both send 0.
        lobjDatabase.Add("@IsDetailed", IIf(pSource = enuNestSourceType.DetailListing, 1, 0))
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure and puts results in a dataset
        lobjDataset = lobjDatabase.Execute

        'Sets the table names
        lobjDataset.Tables(0).TableName = "SessionID"
        ' Five result sets are expected in this order; fewer makes the table renaming throw.
        lobjDataset.Tables(1).TableName = "UnCutMarks"
        lobjDataset.Tables(2).TableName = "ItemLengths"
        lobjDataset.Tables(3).TableName = "Allocation"
        lobjDataset.Tables(4).TableName = "ItemListing"

        'Returns the dataset
        Return lobjDataset

    End Function

    ''' <summary>
    ''' Calls database stored procedure to delete a nest result
    ''' </summary>
    ''' <param name="pSessionID">pSessionID - session id of a current nest result created in normal nesting</param>
    ''' <param name="pIgnoreChecks">ignore checks for manual nesting warnings - manual nesting used in all processes</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <param name="pNestingResultAllocationID">nesting allocation id if in manual cutting</param>
    ''' <param name="pStockID">stock id if in manual cutting and manual allocation made</param>
    ''' <param name="pNestingResultItemListingID">nesting result item listing id if in manual cutting</param>
    ''' <remarks></remarks>
    Public Overloads Sub Delete(ByVal pSessionID As String, _
                      ByVal pIgnoreChecks As Boolean, _
                      ByVal pMode As Integer, _
                      Optional ByVal pNestingResultAllocationID As Integer = -1, _
                      Optional ByVal pStockID As Integer = -1, _
                      Optional ByVal pNestingResultItemListingID As Integer = -1)
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_deletebyid", Me.ConnectString)

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@SessionID", pSessionID)
        ' -1 is the "not given" marker, so the parameter is left off and an id of -1 can never be
        ' sent.
        If pNestingResultAllocationID <> -1 Then lobjDatabase.Add("@NestingResultAllocationID", pNestingResultAllocationID)
        If pStockID <> -1 Then lobjDatabase.Add("@StockID", pStockID)
        If pNestingResultItemListingID <> -1 Then lobjDatabase.Add("@NestingResultItemListingID", pNestingResultItemListingID)
        ' The Boolean is sent as is here, while Insert and Update convert theirs to 0 or 1.
        lobjDatabase.Add("@IgnoreChecks", pIgnoreChecks)
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure to update the record
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)
    End Sub

    ''' <summary>
    ''' Calls database stored procedure to insert a manual cut result
    ''' </summary>
    ''' <param name="pSessionID">Session ID of the current nested result</param>
    ''' <param name="pNestResultID">Parent nest result id for the current nest result</param>
    ''' <param name="pItemID">Item id of the group</param>
    ''' <param name="pDataset">Dataset containing the data values for the update</param>
    ''' <param name="pIgnoreChecks">ignore checks for manual nesting warnings - manual nesting used in all processes</param>
    ''' <param name="pNewLinkID">newly created link id created</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <remarks></remarks>
    Public Overloads Sub Insert(ByVal pSessionID As String, _
                      ByVal pItemID As Integer, _
                      ByVal pNestResultID As Integer, _
                      ByVal pDataset As DataSet, _
                      ByVal pIgnoreChecks As Boolean, _
                      ByVal pMode As Integer, _
                      Optional ByVal pNewLinkID As Integer = -1, _
                      Optional ByVal pSequenceID As Integer = -1, _
                      Optional ByVal pExistingLinkID As Integer = -1, _
                      Optional ByVal pExistingStockID As Integer = -1)
        ' pItemID comes before pNestResultID in this signature, opposite to the documented order.
        ' Both are Integer, so swapped positional arguments still compile.
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_insert", Me.ConnectString)

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@SessionID", pSessionID)
        lobjDatabase.Add("@NestResultID", pNestResultID)
        lobjDatabase.Add("@XML", pDataset.GetXml)
        ' CInt(True) is -1 in Visual Basic, so Math.Abs turns True into 1; False stays 0.
        lobjDatabase.Add("@IgnoreChecks", Math.Abs(CInt(pIgnoreChecks)))
        lobjDatabase.Add("@ItemID", pItemID)
        ' The sequence id is sent under the name @ReqSequenceID.
        If pSequenceID <> -1 Then lobjDatabase.Add("@ReqSequenceID", pSequenceID)
        ' Each optional id is added only when it is not -1, the same marker Delete uses.
        If pNewLinkID <> -1 Then lobjDatabase.Add("@NewLinkID", pNewLinkID)
        If pExistingLinkID <> -1 Then lobjDatabase.Add("@ExistingLinkID", pExistingLinkID)
        If pExistingStockID <> -1 Then lobjDatabase.Add("@ExistingStockID", pExistingStockID)
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure to update the manual cut result
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)
    End Sub

    ''' <summary>
    ''' Updates a manual cut result on the database
    ''' </summary>
    ''' <param name="pSource">View client is coming from - estimate listing, prelim listing, etc</param>
    ''' <param name="pSessionID">Session ID of the current nested result</param>
    ''' <param name="pItemID">Group - item id</param>
    ''' <param name="pNestResultID">Parent nest result id for the current nest result</param>
    ''' <param name="pCancel">Cancel flag passed in from the client</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <remarks></remarks>
    Public Overloads Sub Update(ByVal pSource As enuNestSourceType, ByVal pSessionID As String, ByVal pItemID As Integer, ByVal pNestResultID As Integer, ByVal pCancel As Boolean, ByVal pMode As Integer)
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_update", Me.ConnectString)

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@SessionID", pSessionID)
        lobjDatabase.Add("@NestResultID", pNestResultID)
        lobjDatabase.Add("@ItemID", pItemID)
        ' The Cancel flag gets the same -1 to 1 conversion as IgnoreChecks in Insert.
        lobjDatabase.Add("@Cancel", Math.Abs(CInt(pCancel)))
        lobjDatabase.Add("@IsDetailed", IIf(pSource = enuNestSourceType.DetailListing, 1, 0))
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure to update the record
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)
    End Sub

    ''' <summary>
    ''' Updates the uncut results of a nested detail group
    ''' </summary>
    ''' <param name="pSource">View client is coming from - estimate listing, prelim listing, etc</param>
    ''' <param name="pDataset">Dataset containing the updates that have been made in manual cutting</param>
    ''' <param name="pItemID">Group - item id</param>
    ''' <param name="pSessionID">Session ID of the current nested result listing</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <remarks></remarks>
    Public Sub UpdateUncut(ByVal pSource As enuNestSourceType, ByVal pDataset As DataSet, ByVal pItemID As Integer, ByVal pSessionID As String, ByVal pMode As Integer)
        ' Two separate calls run in sequence: the first reads the uncut results and the second
        ' applies them.
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_getuncutresults", Me.ConnectString)
        Dim lobjDataset As DataSet

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@SessionID", pSessionID)
        lobjDatabase.Add("@IsDetailed", IIf(pSource = enuNestSourceType.DetailListing, 1, 0))
        lobjDatabase.Add("@ItemID", pItemID)
        lobjDatabase.Add("@XML", pDataset.GetXml)
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure to get the uncut results
        lobjDataset = lobjDatabase.Execute

        'Instantiates the database object that will update the stock locations
        lobjDatabase = New Database("p_obj_contractnesting_uncut", Me.ConnectString)

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        ' The whole first result, every table, is passed on, so changing what getuncutresults
        ' returns changes the second procedure's input.
        lobjDatabase.Add("@XML", lobjDataset.GetXml)

        'Runs the stored procedure to update the record
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)
    End Sub

    ''' <summary>
    ''' Gets the marked items and the items for a specified group
    ''' </summary>
    ''' <param name="pSource">View client is coming from - estimate listing, prelim listing, etc</param>
    ''' <param name="pDataset">Group Dataset - list of group info for manual session items</param>
    ''' <param name="pMode">Program area - contracting/sales</param>
    ''' <returns>Dataset containing the marked items and items remaining in a group</returns>
    ''' <remarks></remarks>
    Public Function GetUncut(ByVal pSource As enuNestSourceType, ByVal pDataset As DataSet, ByVal pMode As Integer) As DataSet
        Dim lobjDatabase As New Database("p_obj_contractnesting_manualcut_getuncut", Me.ConnectString)
        Dim lobjDataset As DataSet

        'Adds standard parameters to the stored procedure
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@XML", pDataset.GetXml)
        lobjDatabase.Add("@IsDetailed", IIf(pSource = enuNestSourceType.DetailListing, 1, 0))
        lobjDatabase.Add("@Mode", pMode)

        'Runs the stored procedure to get the uncut items
        lobjDataset = lobjDatabase.Execute

        'Sets the table names
        lobjDataset.Tables(0).TableName = "SessionID"
        ' Four result sets are expected in this order; fewer makes the renaming throw.
        lobjDataset.Tables(1).TableName = "ItemID"
        lobjDataset.Tables(2).TableName = "MarkItems"
        lobjDataset.Tables(3).TableName = "Items"

        'Returns the dataset
        Return lobjDataset
    End Function

    ''' <summary>
    ''' Source view of a nesting request
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enuNestSourceType As Integer
        EstimateListing = 1
        PrelimListing = 2
        DetailListing = 3
    End Enum

End Class


End Namespace
