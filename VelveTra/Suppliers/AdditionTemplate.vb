Imports System
Namespace Suppliers
''' <summary>
''' Represents the AdditionTemplate table in the database.
''' </summary>
Public Class AdditionTemplate
	Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "

#End Region
#Region " New "
	''' <summary>
	''' Creates a new instance of the AdditionTemplate class.
	''' </summary>
	''' <param name="tstrUserName">The name of the currently logged in user.</param>
	''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
	''' <remarks></remarks>
	Public Sub New( _
		ByVal tstrUserName As String, _
	    ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "AdditionTemplate"
        Me.TableAlias2 = "AdditionTemplate_Meta"
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAlias5 = ""
        Me.TableAlias6 = ""
        Me.TableAliasSearch = "AdditionTemplate"

        
        Me.StoredProcInsert = "p_obj_additiontemplate_insert"
        Me.StoredProcUpdate = "p_obj_additiontemplate_update"
        Me.StoredProcDelete = "p_obj_additiontemplate_delete"
        Me.StoredProcSearch = "p_obj_additiontemplate_search"
        Me.StoredProcGetByID = "p_obj_additiontemplate_getbyid"

        ' Export and import are given empty procedure names, unlike Report, which names both.
        Me.StoredProcExport = ""
        Me.StoredProcImport = ""

        Me.StoredProcDeleteByID = "p_obj_additiontemplate_deletebyid"
    End Sub
#End Region

    ''' <summary>
    ''' This sends the whole DataSet as XML to its own procedure, not StoredProcInsert or
    ''' StoredProcUpdate. It returns the procedure's scalar result as an Integer.
    ''' </summary>
    Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer

        Dim lobjDatabase As New Support.Database("p_obj_additiontemplate_save_as_new", _
           Me.ConnectString, True)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@XML", pobjDataSet.GetXml())

        SaveAsNew = lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Function

End Class
End Namespace
