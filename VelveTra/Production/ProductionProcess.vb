' Declares the business object for production processes. The constructor names eight tables:
' ProductionProcess, ProductionProcessRole, ProductionProcessCamXRef and
' ProductionProcessSequence, each with its _Meta table. It also names the insert, update, delete,
' search, get-by-ID and delete-by-ID procedures. One extra method fetches processes for an RF
' barcode delivery note.
Option Strict Off

Imports System.Data.SqlClient

Namespace Production

    Public Class ProductionProcess
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionProcess"
            Me.TableAlias2 = "ProductionProcess_Meta"
            Me.TableAlias3 = "ProductionProcessRole"
            Me.TableAlias4 = "ProductionProcessRole_Meta"
            Me.TableAlias5 = "ProductionProcessCamXRef"
            Me.TableAlias6 = "ProductionProcessCamXRef_Meta"
            Me.TableAlias7 = "ProductionProcessSequence"
            Me.TableAlias8 = "ProductionProcessSequence_Meta"

            Me.TableAliasSearch = "ProductionProcess"

            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_ProductionProcess_insert"
            Me.StoredProcUpdate = "p_obj_ProductionProcess_update"
            Me.StoredProcDelete = "p_obj_ProductionProcess_delete"
            Me.StoredProcSearch = "p_obj_ProductionProcess_search"
            Me.StoredProcGetByID = "p_obj_ProductionProcess_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_ProductionProcess_deletebyid"
        End Sub

        Public Function RFGetProcessesForDeliveryNote(ByVal pintPWOCID As Integer, ByVal pintNoteID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_barcode_rf_get_processes_for_pwoc", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@PWOCID", pintPWOCID)
            ldb.Add("@NoteID", pintNoteID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

    End Class

End Namespace
