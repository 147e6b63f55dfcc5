' Declares an abstract business object for additions: its constructor forwards the user name and
' connection string to the base object, names the Addition and Addition_Meta tables, blanks every
' other alias including the search alias, and assigns the insert, update, delete, search,
' get-by-id and delete-by-id stored procedure names.
Imports System
Public MustInherit Class Additions
	Inherits VelveTra.Base.BaseBusinessObject

#Region " Declarations "

    Private _additions As DataSet

#End Region

#Region " New "

    Public Sub New( _
		ByVal tstrUserName As String, _
	ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "Addition"
        Me.TableAlias2 = "Addition_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAlias7 = ""
        Me.TableAlias8 = ""
        Me.TableAlias9 = ""
        Me.TableAlias10 = ""
        Me.TableAliasSearch = ""

        Me.StoredProcInsert = "p_obj_addition_insert"
        Me.StoredProcUpdate = "p_obj_addition_update"
        Me.StoredProcDelete = "p_obj_addition_delete"
        Me.StoredProcSearch = "p_obj_addition_search"
        Me.StoredProcGetByID = "p_obj_addition_getbyid"
        Me.StoredProcDeleteByID = "p_obj_addition_deletebyid"

    End Sub

#End Region

End Class
