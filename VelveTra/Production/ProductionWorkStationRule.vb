Imports VelveTra.Support

Namespace Production


    ''' <summary>
    ''' Configures workstation rule tables and procedures, and adds a search over sections and
    ''' items.
    ''' </summary>
    Public Class ProductionWorkStationRule
        Inherits VelveTra.Base.BaseBusinessObject

        ''' <summary>
        ''' Assigns the table aliases and procedure names onto the base object after the base
        ''' constructor receives the user name and connection string.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.new(tstrUserName, tstrConnectString)

            ' Each table alias is followed by its _Meta counterpart: rule with rule meta, and rule
            ' item with rule item meta.
            Me.TableAlias1 = "ProductionWorkStationRule"
            Me.TableAlias2 = "ProductionWorkStationRule_Meta"
            Me.TableAlias3 = "ProductionWorkStationRuleItem"
            Me.TableAlias4 = "ProductionWorkStationRuleItem_Meta"
            ' Searches use the ProductionWorkStation alias, not the rule table.
            Me.TableAliasSearch = "ProductionWorkStation"

            ' Unlike ProductionWorkStation, export and import are given procedure names here.
            Me.StoredProcInsert = "p_obj_productionworkstationrule_insert"
            Me.StoredProcUpdate = "p_obj_productionworkstationrule_update"
            Me.StoredProcDelete = "p_obj_productionworkstationrule_delete"
            Me.StoredProcSearch = "p_obj_productionworkstationrule_search"
            Me.StoredProcGetByID = "p_obj_productionworkstationrule_getbyid"
            Me.StoredProcExport = "p_obj_productionworkstationrule_export"
            Me.StoredProcImport = "p_obj_productionworkstationrule_import"
            Me.StoredProcDeleteByID = "p_obj_productionworkstationrule_deletebyid"
        End Sub

        Public Function SearchSectionsandItems(ByVal rows As Integer, ByVal pSearchType As Integer, ByVal pintItemId As Integer, ByVal pintsectiontypeid As Integer, ByVal pstrsectionsize As String) As DataSet

            Dim s As New Database("p_obj_productionworkstationrule_SectionsorItems_search", ConnectString, True)
            s.Add("@username", UserName)
            s.Add("@rows", rows)
            s.Add("@id", pintItemId)
            s.Add("@p1", pSearchType)
            s.Add("@p2", pintsectiontypeid)
            s.Add("@p3", pstrsectionsize)
            ' The tables come back exactly as the procedure shapes them, with no check on the
            ' table or row count.
            Dim Results As DataSet = s.Execute(Database.ResultType.DataSet, False, True)
            ' Only the dataset is renamed; the tables keep the names the procedure returns.
            Results.DataSetName = "WorkShopInventory"
            Return Results

        End Function

    End Class

End Namespace
