' Sets up the business object for production stages and adds no methods of its own. The
' constructor names the ProductionStage table, its metadata table and the search alias. It also
' names the insert, update, delete, search, get-by-ID and delete-by-ID procedures. The third and
' fourth aliases and the export and import procedures are left as empty strings.
Option Strict Off
Imports System.Data.SqlClient

Namespace Production

    Public Class ProductionStage
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionStage"
            Me.TableAlias2 = "ProductionStage_Meta"
            Me.TableAlias3 = ""
            Me.TableAlias4 = ""
            Me.TableAliasSearch = "ProductionStage"

            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_productionstage_insert"
            Me.StoredProcUpdate = "p_obj_productionstage_update"
            Me.StoredProcDelete = "p_obj_productionstage_delete"
            Me.StoredProcSearch = "p_obj_productionstage_search"
            Me.StoredProcGetByID = "p_obj_productionstage_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_productionstage_deletebyid"
        End Sub

    End Class

End Namespace
