' Loads nesting-order listings for one contract listing. It calls a single stored procedure
' through Support.Database, passing the current user name and the listing ID. The constructor
' fills the base class's table alias and stored procedure name properties and sets several of them
' to empty strings.
Option Strict Off
Imports System.Data.SqlClient


Namespace Production

    Public Class ProductionNestingOrdering
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionNestingOrdering"
            Me.TableAlias2 = "ProductionNestingOrdering_Meta"
            Me.TableAlias3 = ""
            Me.TableAlias4 = ""
            Me.TableAliasSearch = "ProductionNestingOrdering"
            ' set stored procedure names here
            Me.StoredProcInsert = ""
            Me.StoredProcUpdate = ""
            Me.StoredProcDelete = ""
            Me.StoredProcSearch = "p_obj_production_nestingordering_search"
            Me.StoredProcGetByID = "p_obj_production_nestingordering_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = ""
        End Sub

        ''' <summary>
        ''' The procedure's result sets come back unchanged except for the DataSet name. Setting it
        ''' to ContractListing makes XML produced from this DataSet use ContractListing as the root
        ''' element.
        ''' </summary>
        Public Overridable Function GetListings(ByVal tintContractListingID As Integer) As DataSet

            Dim ldb As New Support.Database("p_obj_production_nestingordering_get_listings", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", tintContractListingID)

            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.DataSetName = "ContractListing"

            Return lds

        End Function


    End Class

End Namespace
