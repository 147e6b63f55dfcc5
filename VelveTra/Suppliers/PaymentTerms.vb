Imports System
Namespace Suppliers
''' <summary>
''' Represents the PaymentTerms table in the database.
''' </summary>
Public Class PaymentTerms
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "
#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the PaymentTerms class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		' Only two table aliases and the search alias are set. Other aliases and the export and
		' import procedures keep what the base constructor gave them.
		MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "PaymentTerms"
        Me.TableAlias2 = "PaymentTerms_Meta"
        Me.TableAliasSearch = "PaymentTerms"

        Me.StoredProcInsert = "p_obj_PaymentTerms_insert"
        Me.StoredProcUpdate = "p_obj_PaymentTerms_update"
        Me.StoredProcDelete = "p_obj_PaymentTerms_delete"
        Me.StoredProcSearch = "p_obj_PaymentTerms_search"
        Me.StoredProcGetByID = "p_obj_PaymentTerms_getbyid"

        Me.StoredProcDeleteByID = "p_obj_PaymentTerms_deletebyid"
    End Sub
#End Region

End Class
End Namespace
