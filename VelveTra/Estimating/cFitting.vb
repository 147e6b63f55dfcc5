Imports System

Namespace Estimating
    ''' <summary>
    ''' Business object for fittings. Aliases 3 and 4 name the fitting process tables loaded with
    ''' each fitting.
    ''' </summary>
    Public Class Fitting
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "Fitting"
            Me.TableAlias2 = "Fitting_Meta"
            Me.TableAlias3 = "FittingProcess"
            Me.TableAlias4 = "FittingProcess_Meta"
            Me.TableAliasSearch = "Fitting"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_Fitting_insert"
            Me.StoredProcUpdate = "p_obj_Fitting_update"
            Me.StoredProcDelete = "p_obj_Fitting_delete"
            Me.StoredProcSearch = "p_obj_Fitting_search"
            Me.StoredProcGetByID = "p_obj_Fitting_getbyid"
            Me.StoredProcDeleteByID = "p_obj_fitting_deletebyid"
            Me.StoredProcExport = "p_obj_fitting_export"
            Me.StoredProcImport = "p_obj_fitting_import"

        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Business object for fitting groups. Aliases 3 and 4 name the items listed in each group.
    ''' </summary>
    Public Class FittingGroup
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "FittingGroup"
            Me.TableAlias2 = "FittingGroup_Meta"
            Me.TableAlias3 = "FittingGroupItem"
            Me.TableAlias4 = "FittingGroupItem_Meta"
            Me.TableAliasSearch = "FittingGroup"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_FittingGroup_insert"
            Me.StoredProcUpdate = "p_obj_FittingGroup_update"
            Me.StoredProcDelete = "p_obj_FittingGroup_delete"
            Me.StoredProcSearch = "p_obj_FittingGroup_search"
            Me.StoredProcGetByID = "p_obj_FittingGroup_getbyid"
            Me.StoredProcDeleteByID = "p_obj_fittinggroup_deletebyid"
            Me.StoredProcExport = "p_obj_fittinggroup_export"
            Me.StoredProcImport = "p_obj_fittinggroup_import"

        End Sub
#End Region

    End Class

End Namespace
