Imports System

Namespace Estimating
    ''' <summary>
    ''' Business object for processes. It sets search, import and export procedures besides save,
    ''' delete and get.
    ''' </summary>
    Public Class Process
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "Process"
            Me.TableAlias2 = "Process_Meta"
            Me.TableAliasSearch = "Process"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_Process_insert"
            Me.StoredProcUpdate = "p_obj_Process_update"
            Me.StoredProcDelete = "p_obj_Process_delete"
            Me.StoredProcSearch = "p_obj_Process_search"
            Me.StoredProcGetByID = "p_obj_Process_getbyid"
            Me.StoredProcImport = "p_obj_process_import"
            Me.StoredProcExport = "p_obj_process_export"
            Me.StoredProcDeleteByID = "p_obj_process_deletebyid"

        End Sub
#End Region

    End Class

End Namespace
