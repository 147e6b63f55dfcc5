' Manages the categories that belong to an analysis. The constructor configures the base with
' category and category-unit table aliases and the standard routine names. The added methods
' attach existing categories or whole category sets to an analysis, read rules, copy, delete
' listings and save a copy. Each one sends the user name first to a single named routine. Each
' Integer-returning method converts the routine's scalar on return. GetRules alone returns a
' DataSet and renames it and its first table.
Imports VelveTra.Support

Namespace QS

    Public Class QSAnalysisCategory
        Inherits VelveTra.Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            Me.TableAlias1 = "QSAnalysisCategory"
            Me.TableAlias2 = "QSAnalysisCategory_Meta"
            Me.TableAlias3 = "QSAnalysisCategoryUnit"
            Me.TableAlias4 = "QSAnalysisCategoryUnit_Meta"

            Me.TableAliasSearch = "QSAnalysisCategory"

            Me.StoredProcInsert = "p_obj_qs_analysis_category_insert"
            Me.StoredProcUpdate = "p_obj_qs_analysis_category_update"
            Me.StoredProcDelete = "p_obj_qs_analysis_category_delete"
            Me.StoredProcSearch = "p_obj_qs_analysis_category_search"
            Me.StoredProcGetByID = "p_obj_qs_analysis_category_getbyid"
            Me.StoredProcDeleteByID = "p_obj_qs_analysis_category_deletebyid"

        End Sub

        ''' <summary>
        ''' Sends the analysis ID, an existing category ID, and a name and description for the new
        ''' entry. Returns the routine's scalar as an Integer.
        ''' </summary>
        Public Function AddExistingCategory(intQSAnalysisID As Integer, _
                                            intQSCategoryID As Integer, _
                                            strQSAnalysisCategoryName As String, _
                                            strQSAnalysisCategoryDescription As String) As Integer

            Dim s As New Database("p_obj_qs_analysis_category_add", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", intQSAnalysisID)
            s.Add("@QSCategoryID", intQSCategoryID)
            s.Add("@QSAnalysisCategoryName", strQSAnalysisCategoryName)
            s.Add("@QSAnalysisCategoryDescription", strQSAnalysisCategoryDescription)
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function

        ''' <summary>
        ''' Same call shape as AddExistingCategory, but passes a category set ID and no name or
        ''' description.
        ''' </summary>
        Public Function AddExistingCategorySet(intQSAnalysisID As Integer, _
                                               intQSCategorySetID As Integer) As Integer

            Dim s As New Database("p_obj_qs_analysis_category_set_add", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", intQSAnalysisID)
            s.Add("@QSCategorySetID", intQSCategorySetID)
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function

        Public Function GetRules(ByVal pQSAnalysisCategoryID As Integer) As DataSet
            Dim s As New Database("p_obj_qs_analysis_category_getrules", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@id", pQSAnalysisCategoryID)
            Dim dsResults As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            dsResults.DataSetName = "QSAnalysisCategoryRules"
            dsResults.Tables(0).TableName = "QSAnalysisCategoryRules"
            Return dsResults
        End Function

        Public Function CopyCategory(pQSAnalysisID As Integer, pQSAnalysisCategoryID As DataSet) As Integer
            Dim s As New Database("p_obj_qs_analysis_category_copy", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisID", pQSAnalysisID)
            s.Add("@QSAnalysisCategories", pQSAnalysisCategoryID.GetXml)
            Return s.Execute(Database.ResultType.Scalar, False, True)

        End Function

        Public Function DeleteItemListing(ByVal pQSAnalysisListingID As Integer) As Integer
            Dim s As New Database("p_obj_qs_analysis_category_delete_itemlistings", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@QSAnalysisListingID", pQSAnalysisListingID)
            Return s.Execute(Database.ResultType.Scalar, False, True)
        End Function

        ''' <summary>
        ''' Only the XML is sent here; unlike the workstation SaveAsNew, no FeedbackScript value is
        ''' read from the first row.
        ''' </summary>
        Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer
            Dim s As New Database("p_obj_qs_analysis_category_save_as_new", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@XML", pobjDataSet.GetXml())
            Return s.Execute(Database.ResultType.Scalar, False, True)
        End Function

    End Class

End Namespace
