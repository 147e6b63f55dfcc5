' Manages an analysis record and the categories, listings and calculations that hang off it. The
' constructor gives the base its table aliases and routine names for the standard operations. The
' extra methods each open a Database for one named routine, send the user name followed by their
' IDs, and execute it. The Get methods execute for a DataSet and rename its tables so XML and
' binding use fixed names. The Subs execute for a scalar that is thrown away, so nothing comes
' back to the caller. Several methods key on a category ID, and MoveItems takes both a target and
' a source category.
Imports VelveTra.Support

Namespace QS

    Public Class QSAnalysis
        Inherits VelveTra.Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSAnalysis"
            Me.TableAlias2 = "QSAnalysis_Meta"
            ' Only the first two aliases name tables; the third and fourth are empty. No export or
            ' import routine is assigned here.
            Me.TableAlias3 = ""
            Me.TableAlias4 = ""

            Me.TableAliasSearch = "QSAnalysis"

            Me.StoredProcInsert = "p_obj_qs_analysis_insert"
            Me.StoredProcUpdate = "p_obj_qs_analysis_update"
            Me.StoredProcDelete = "p_obj_qs_analysis_delete"
            Me.StoredProcSearch = "p_obj_qs_analysis_search"
            Me.StoredProcGetByID = "p_obj_qs_analysis_getbyid"
            Me.StoredProcDeleteByID = "p_obj_qs_analysis_deletebyid"

        End Sub

        ''' <summary>
        ''' This call expects two result tables: the first is renamed to categories and the second
        ''' to tree data. A result with fewer than two tables makes the Tables(1) access throw.
        ''' </summary>
        Public Function GetCategories(ByVal pQSAnalysisID As Integer) As DataSet

            Dim s As New Database("p_obj_qs_analysis_get_categories", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSAnalysisCategories"
            dsResults.Tables(0).TableName = "QSAnalysisCategories"
            dsResults.Tables(1).TableName = "QSAnalysisTreeData"
            Return dsResults

        End Function

        Public Function GetCategoriesListings(ByVal pQSAnalysisID As Integer, ByVal pQSAnalysisCategoryID As Integer) As DataSet

            Dim s As New Database("p_obj_qs_analysis_get_categories_listings", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            s.Add("@QSAnalysisCategoryID", pQSAnalysisCategoryID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSAnalysisCategoriesListings"
            dsResults.Tables(0).TableName = "QSAnalysisCategoriesListings"
            Return dsResults

        End Function

        ''' <summary>
        ''' This method and GetCategoriesRevisedListingItems have the same shape as
        ''' GetCategoriesListings. Each keys on the analysis ID alone and renames the single table
        ''' it relies on.
        ''' </summary>
        Public Function GetCategoriesUnassignedListings(ByVal pQSAnalysisID As Integer) As DataSet

            Dim s As New Database("p_obj_qs_analysis_get_categories_unassigned_listings", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSAnalysisCategoriesUnassignedListings"
            dsResults.Tables(0).TableName = "QSAnalysisCategoriesUnassignedListings"
            Return dsResults

        End Function

        Public Function GetCategoriesRevisedListingItems(ByVal pQSAnalysisID As Integer) As DataSet

            Dim s As New Database("p_obj_qs_analysis_get_revised_listings", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSAnalysisCategoriesRevisedListingItems"
            dsResults.Tables(0).TableName = "QSAnalysisCategoriesRevisedListingItems"
            Return dsResults

        End Function

        ''' <summary>
        ''' The delete methods pass only identifiers and ignore the scalar returned, so the caller
        ''' gets no count or status back.
        ''' </summary>
        Public Sub DeleteCategory(ByVal pQSAnalysisCategoryID As Integer)

            Dim s As New Database("p_obj_qs_analysis_category_delete", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisCategoryID", pQSAnalysisCategoryID)
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        Public Sub DeleteRevisedListingItem(ByVal pQSAnalysisID As Integer, ByVal pMarkItemID As Integer)

            Dim s As New Database("p_obj_qs_analysis_revised_listing_delete", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            s.Add("@MarkItemID", pMarkItemID)
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' The whole import happens in the named routine, driven by the category ID, the phase and
        ''' lot names and the Boolean flag. Nothing is returned.
        ''' </summary>
        Public Sub ImportItemListings(ByVal pQSAnalysisCategoryID As Integer, ByVal pstrPhaseName As String, ByVal pstrLotName As String, ByVal pblnRemoveManualListedItems As Boolean)

            Dim s As New Database("p_obj_qs_analysis_get_itemlistings", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisCategoryID", pQSAnalysisCategoryID)
            s.Add("@PhaseName", pstrPhaseName)
            s.Add("@LotName", pstrLotName)
            s.Add("@RemoveManualListedItems", pblnRemoveManualListedItems)
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        Public Sub Calculate(ByVal pQSAnalysisCategoryID As Integer)

            Dim s As New Database("p_obj_qs_analysis_calculate", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisCategoryID", pQSAnalysisCategoryID)
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' Arguments run target first, then source, so swapping them reverses the move. The listing
        ''' identifiers travel as the XML of the supplied DataSet.
        ''' </summary>
        Public Sub MoveItems(ByVal pQSToAnalysisCategoryID As Integer, ByVal pQSFromAnalysisCategoryID As Integer, ByVal pListingID As DataSet)

            Dim s As New Database("p_obj_qs_analysis_move_items", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSToAnalysisCategoryID", pQSToAnalysisCategoryID)
            s.Add("@QSFromAnalysisCategoryID", pQSFromAnalysisCategoryID)
            s.Add("@Listings", pListingID.GetXml)
            s.Execute(Database.ResultType.Scalar, False, True)

        End Sub

    End Class

End Namespace
