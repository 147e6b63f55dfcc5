' Represents production templates. The constructor names six tables (templates, template processes
' and process timings, each with a _Meta table) plus the standard procedures. Getrules reads a
' template's capability rules as a named DataSet. SaveAsNew sends a template DataSet as XML and
' returns the Integer the procedure gives back.
Option Strict Off
Imports System.Data.SqlClient

Namespace Production


    Public Class ProductionTemplate
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionTemplate"
            Me.TableAlias2 = "ProductionTemplate_Meta"
            Me.TableAlias3 = "ProductionTemplateProcess"
            Me.TableAlias4 = "ProductionTemplateProcess_Meta"
            Me.TableAlias5 = "ProductionTemplateProcessTiming"
            Me.TableAlias6 = "ProductionTemplateProcessTiming_Meta"
            Me.TableAliasSearch = "ProductionTemplate"
            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_productiontemplate_insert"
            Me.StoredProcUpdate = "p_obj_productiontemplate_update"
            Me.StoredProcDelete = "p_obj_productiontemplate_delete"
            Me.StoredProcSearch = "p_obj_productiontemplate_search"
            Me.StoredProcGetByID = "p_obj_productiontemplate_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_productiontemplate_deletebyid"
        End Sub


        ''' <summary>
        ''' Both the DataSet and its first table are named ProductionTemplateCapability, so GetXml
        ''' output uses that name for the root and row elements. At least one result set is
        ''' required.
        ''' </summary>
        Public Function Getrules(ByVal pintProductionTemplateID As Integer) As DataSet

            Dim ldb As New Support.Database("p_obj_productiontemplate_getrules", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionTemplateID)
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)

            lds.DataSetName = "ProductionTemplateCapability"
            lds.Tables(0).TableName = "ProductionTemplateCapability"

            Return lds
        End Function

        ''' <summary>
        ''' The scalar is converted with CInt. A Nothing result becomes 0, while DBNull or
        ''' non-numeric text throws InvalidCastException.
        ''' </summary>
        Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer
            Dim ldb As New Support.Database("p_obj_productiontemplate_save_as_new", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@XML", pobjDataSet.GetXml())

            Return CInt(ldb.Execute(Support.Database.ResultType.Scalar, False, True))

        End Function
    End Class

End Namespace
