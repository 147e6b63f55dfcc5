' Reads and writes system options, each a row keyed by SystemOptionID with a Value column. GetAll,
' GetDBVersion and GetClientSupportedVersions share one procedure that returns every option, and
' the two version getters filter it in memory for a single ID. SetValue, GetSystemCurrencyCode and
' GetSpecificOption each call their own procedure.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class SystemOption
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemOption"
        Me.TableAlias2 = "SystemOption_Meta"
        Me.TableAliasSearch = "SystemOption"
        Me.StoredProcInsert = "p_obj_SystemOption_insert"
        Me.StoredProcUpdate = "p_obj_SystemOption_update"
        Me.StoredProcDelete = "p_obj_SystemOption_delete"
        Me.StoredProcSearch = "p_obj_SystemOption_search"
        Me.StoredProcGetByID = "p_obj_SystemOption_getbyid"
    End Sub

    ''' <summary>
    ''' Names the DataSet SystemOptionObject and renames its tables through RenameDataTables; the
    ''' version getters instead read the raw first table.
    ''' </summary>
    Public Function GetAll() As System.Data.DataSet

        Dim objDB As New Database("p_obj_systemoption_getall", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        Dim dtsGetAll As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        dtsGetAll.DataSetName = Me.TableAlias1 & "Object"

        'rename the default tables and columns names
        Me.RenameDataTables(dtsGetAll)
        Return dtsGetAll
    End Function

    ''' <summary>
    ''' Writes one option's value as a string; the scalar result is discarded.
    ''' </summary>
    Public Sub SetValue(ByVal tnSystemOptionID As Integer, ByVal tcNewValue As String)
        Dim objDB As New Database("p_obj_systemoption_set_value", Me.ConnectString, True)
        objDB.Add("@UserName", Me.UserName)
        objDB.Add("@id", tnSystemOptionID)
        objDB.Add("@value", tcNewValue)
        objDB.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Function GetDBVersion() As String
        Dim objDB As New Database("p_obj_systemoption_getall", Me.ConnectString, True)
        objDB.Add("@UserName", Me.UserName)
        Dim dtsOptions As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        ' Fetches every option and filters the first table in memory; if no row has ID 0, the
        ' string "0" is returned. Value is converted to String on return, so a DBNull value would
        ' throw.
        Dim dtvOption As New DataView(dtsOptions.Tables(0))
        'Get Option with ID = 0 which has the DB Version Information
        dtvOption.RowFilter = "SystemOptionID = 0"
        If dtvOption.Count > 0 Then
            Return dtvOption(0)("Value")
        End If
        Return "0"
    End Function

    Public Function GetClientSupportedVersions() As String
        Dim objDB As New Database("p_obj_systemoption_getall", Me.ConnectString, True)
        objDB.Add("@UserName", Me.UserName)
        Dim dtsOptions As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        ' Follows the same pattern as GetDBVersion for option 95: a missing row yields "0",
        ' otherwise the stored Value text is returned.
        Dim dtvOption As New DataView(dtsOptions.Tables(0))
        'Get Option with ID = 95 which has the client supported versions
        dtvOption.RowFilter = "SystemOptionID = 95"
        If dtvOption.Count > 0 Then
            Return dtvOption(0)("Value")
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' Returns the second column of the first row by position, not by name, so the procedure's
    ''' column order matters; an empty table gives an empty string.
    ''' </summary>
    Public Function GetSystemCurrencyCode() As String
        Dim objDB As New Database("p_obj_systemoption_getcurrency", Me.ConnectString, True)
        objDB.Add("@UserName", Me.UserName)
        Dim dts As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        If dts.Tables(0).Rows.Count > 0 Then
            Return dts.Tables(0).Rows(0).Item(1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Any failure, such as a connection or procedure error, is caught and turned into Nothing, so
    ''' callers must check for Nothing rather than catch an exception.
    ''' </summary>
    Public Function GetSpecificOption(ByVal pOptionID As Integer) As DataSet
        Try
            Dim objDb As New Database("p_obj_systemoption_getoptionbyid", Me.ConnectString, True)
            objDb.Add("@UserName", Me.UserName)
            objDb.Add("@id", pOptionID)
            Return objDb.Execute(Database.ResultType.DataSet, False, True)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
End Namespace
