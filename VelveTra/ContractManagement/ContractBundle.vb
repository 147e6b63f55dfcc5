Imports VelveTra.Base
Imports VelveTra.Support

Namespace ContractManagement
''' <summary>
''' All functions relating to database connection and communication for ContractBundleController
''' </summary>
''' <remarks></remarks>
Public Class ContractBundle
    Inherits BaseBusinessObject
    ''' <summary>
    ''' Initialises ContractBundle class parameters
    ''' </summary>
    ''' <param name="tstrUserName">Logged on username</param>
    ''' <param name="tstrConnectString">Database connection string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractBundle"
        Me.TableAlias2 = "ContractBundle_Meta"
        ' Aliases 3 and 4 are left empty because this object uses only the bundle table and its
        ' meta table.
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""

        Me.TableAliasSearch = "ContractBundle"

        ' Only update and get-by-id have procedures; insert, delete, search and delete-by-id stay
        ' empty.
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = "p_obj_contract_bundle_update"
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_contract_bundle_getbyid"
        Me.StoredProcDeleteByID = ""

    End Sub

End Class
End Namespace
