' Wraps the CAD interface record for the shared base business object. The constructor points the
' base class at the CADInterface tables and stored procedures, and the overrides move a separate
' CustomFields table in and out of the main dataset. Insert and Update detach CustomFields from
' the caller's dataset and send it as its own XML parameter, next to the main XML and the first
' row's Script value. GetByID works the other way: it parses the XML held in the row's
' CustomFields column back into a table at index 2. GetUserFieldData builds the list of active
' user-defined fields for a system object id.
Imports System.Xml
Imports VelveTra.Support


Namespace CadInterfaces

	Public Class CadInterface
		Inherits VelveTra.Base.BaseBusinessObject

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)
			' Table aliases and procedure names are state inherited from the base class; Insert
			' and Update below read the insert and update names set here.
			TableAlias1 = "CADInterface"
			TableAlias2 = "CADInterface_Meta"
			TableAlias3 = "CustomFields"
			TableAliasSearch = "CADInterface"

			StoredProcInsert = "p_obj_CadInterface_insert"
			StoredProcUpdate = "p_obj_CadInterface_update"
			StoredProcDelete = "p_obj_CadInterface_delete"
			StoredProcSearch = "p_obj_CadInterface_search"
			StoredProcGetByID = "p_obj_CadInterface_getbyid"
			StoredProcDeleteByID = "p_obj_cadinterface_deletebyid"

			StoredProcExport = "p_obj_cadinterface_export"
			StoredProcImport = "p_obj_cadinterface_import"

		End Sub


		Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer

			Dim objDataSet As New DataSet
			Dim objDR As DataRow

			' An empty procedure name ends the call before anything is touched, so the function
			' returns the Integer default of 0.
			If StoredProcInsert = "" Then Exit Function

			' The input must hold a CustomFields table. It is copied into a separate dataset and
			' then removed from the caller's dataset, so the caller no longer has it after the
			' call. Removing it keeps the custom fields out of the @XML payload.
			objDataSet.Tables.Add(tobjDataSet.Tables("CustomFields").Copy)
			tobjDataSet.Tables.Remove("CustomFields")

			Dim xInterface As New VelveTra.Support.Database(StoredProcInsert, ConnectString, True)
			xInterface.Add("@UserName", UserName)
			xInterface.Add("@XML", tobjDataSet.GetXml)
			' Script is read from the first row of the first table, so that table must have at
			' least one row once CustomFields is gone.
			xInterface.Add("@Script", tobjDataSet.Tables(0).Rows(0)("Script"))
			xInterface.Add("@CustomFields", objDataSet.GetXml)

			' The scalar the procedure returns becomes the function result, converted to Integer.
			Insert = xInterface.Execute(Database.ResultType.Scalar, , True)

		End Function

		''' <summary>
		''' The parameter is typed Object, so its Tables and GetXml calls are late-bound and it must
		''' be a DataSet at run time. It loses its CustomFields table just as in Insert.
		''' </summary>
		Public Overrides Sub Update(ByVal tobjDataSet As Object)

			If StoredProcUpdate = "" Then Exit Sub
			Dim xDataSet As New DataSet
			xDataSet.Tables.Add(CType(tobjDataSet.Tables("CustomFields"), DataTable).Copy)
			CType(tobjDataSet, DataSet).Tables.Remove("CustomFields")

			Dim xInterface As New VelveTra.Support.Database(StoredProcUpdate, ConnectString, True)
			xInterface.Add("@UserName", UserName)
			xInterface.Add("@XML", tobjDataSet.GetXml)
			xInterface.Add("@Script", tobjDataSet.Tables(0).Rows(0)("Script"))
			xInterface.Add("@CustomFields", xDataSet.GetXml)
			' Any scalar returned by the update procedure is ignored.
			xInterface.Execute(Database.ResultType.Scalar, , True)

		End Sub

		Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As System.Data.DataSet
			Dim xDS As DataSet
			Dim xCustomFieldsDataSet As New DataSet
			Dim xCustomFieldsXML As New XmlDocument
			Dim xSR As System.IO.StringReader

			' The base load runs first. Custom fields are then added only when exactly one
			' CADInterface row came back and its CustomFields column is not null.
			xDS = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)

			If xDS.Tables("CADInterface").Rows.Count = 1 Then ' check that it retrieved an interface
				If Not IsDBNull(xDS.Tables("CADInterface").Rows(0)("CustomFields")) Then 'check if interface has field values
					'convert xml field data into dataset object
					xCustomFieldsXML.LoadXml(xDS.Tables("CADInterface").Rows(0)("CustomFields").ToString)
					' The stored text is parsed into an XmlDocument, and its InnerXml is handed to
					' ReadXml, which infers tables from the elements. A CustomFields table appears
					' only if the XML has elements of that name.
					xSR = New System.IO.StringReader(xCustomFieldsXML.InnerXml)
					xCustomFieldsDataSet.ReadXml(xSR)
					'add custom field data to returned dataset
					If Not xCustomFieldsDataSet.Tables("CustomFields") Is Nothing Then
						' SystemObjectID is added as an empty Integer column when the stored XML
						' lacks it, so the table matches the shape of the empty one built below.
						If Not xCustomFieldsDataSet.Tables("CustomFields").Columns.Contains("SystemObjectID") Then
							xCustomFieldsDataSet.Tables("CustomFields").Columns.Add("SystemObjectID", GetType(Integer))
						End If
						xDS.Tables.Add(xCustomFieldsDataSet.Tables("CustomFields").Copy)
					End If
				End If
			End If

			' Two tables at this point means no custom-field table was appended, so an empty one
			' with the same four columns is added. Whatever table sits at index 2 is then named
			' CustomFields, the name Insert and Update later look up.
			If xDS.Tables.Count = 2 Then
				xDS.Tables.Add()
				xDS.Tables(2).Columns.Add("ColumnName", GetType(String))
				xDS.Tables(2).Columns.Add("ColumnMapping", GetType(String))
				xDS.Tables(2).Columns.Add("DataType", GetType(Byte))
				xDS.Tables(2).Columns.Add("SystemObjectID", GetType(Integer))
			End If

			With xDS.Tables(2)
				.TableName = "CustomFields"
			End With

			Return xDS

		End Function

		''' <summary>
		''' Builds one UserFieldInfo row per active user field of the object's type. Only ids 148,
		''' 124, 125 and 126 map to a table name; any other id leaves the name empty when it is sent
		''' to p_obj_userfield_get.
		''' </summary>
		Public Overrides Function GetUserFieldData(ByVal SystemObjectID As Integer) As DataSet
			'this stored procedure is checked with _Userfield table single row at least

			Dim xIndex As Integer
			Dim xDataTable As System.Data.DataTable
			Dim xDataRowFromDB As System.Data.DataRow
			Dim xDataRowForDT As Data.DataRow
			Dim xDSFromDB As New DataSet
			Dim xDSForForm As New DataSet
			Dim xDp As Database
			Dim xTableName As String = String.Empty

			'fix the names that are looked up in userfield table
			Select Case SystemObjectID
				Case 148 'SystemObjectID.ContractMark
					xTableName = "ContractMark"
				Case 124 'SystemObjectID.ContractMarkItem
					xTableName = "ContractMarkItem"
				Case 125 'SystemObjectID.ContractPrelimMark
					xTableName = "ContractPrelimMark"
				Case 126 'SystemObjectID.ItemListing
					xTableName = "ItemListing"
			End Select

			xDp = New Database("p_obj_userfield_get", ConnectString, True)
			xDp.Add("@UserName", UserName)
			xDp.Add("@SystemObjectName", xTableName)

			'get userfield datain dataset
			xDSFromDB = xDp.Execute(Database.ResultType.DataSet, , True)

			xDataTable = New System.Data.DataTable("UserFieldInfo")
			xDataTable.Columns.Add("Label", GetType(String))
			xDataTable.Columns.Add("Value", GetType(String))
			xDataTable.Columns.Add("DataType", GetType(String))
			xDataTable.Columns.Add("ColumnName", GetType(String))
			xDataTable.Columns.Add("Mandatory", GetType(Boolean))
			xDataTable.Columns.Add("ColumnMapping", GetType(String))
			xDataTable.Columns.Add("SystemObjectID", GetType(Integer))
			' With no definition row, the empty table is still returned, so callers get the same
			' columns either way.
			If xDSFromDB.Tables(0).Rows.Count = 0 Then
				xDSForForm.Tables.Add(xDataTable)
				Return xDSForForm
			End If
			xDataRowFromDB = xDSFromDB.Tables(0).Rows(0)
			'add string fields
			For xIndex = 1 To 22 '22 fields max
				If CBool(xDataRowFromDB("String" & xIndex & "Active")) = True Then
					xDataRowForDT = xDataTable.NewRow
					xDataRowForDT("Label") = xDataRowFromDB("String" & xIndex & "Label")
					xDataRowForDT("ColumnName") = "String" & xIndex
					xDataRowForDT("DataType") = 1 '1 = string, 2 = float, 3 = date, 4 = bool
					xDataRowForDT("Mandatory") = xDataRowFromDB("String" & xIndex & "Mandatory")
					xDataTable.Rows.Add(xDataRowForDT)
				End If
			Next
			'add float fields
			For xIndex = 1 To 8 '8 fields max
				If CBool(xDataRowFromDB("Float" & xIndex & "Active")) = True Then
					xDataRowForDT = xDataTable.NewRow
					xDataRowForDT("Label") = xDataRowFromDB("Float" & xIndex & "Label")
					xDataRowForDT("ColumnName") = "Float" & xIndex
					xDataRowForDT("DataType") = 2 '1 = string, 2 = float, 3 = date, 4 = bool
					xDataRowForDT("Mandatory") = xDataRowFromDB("Float" & xIndex & "Mandatory")
					xDataTable.Rows.Add(xDataRowForDT)
				End If
			Next
			'add datetime fields
			For xIndex = 1 To 6 '6 fields max
				If CBool(xDataRowFromDB("DateTime" & xIndex & "Active")) = True Then
					xDataRowForDT = xDataTable.NewRow
					xDataRowForDT("Label") = xDataRowFromDB("DateTime" & xIndex & "Label")
					xDataRowForDT("ColumnName") = "DateTime" & xIndex
					xDataRowForDT("DataType") = 3 '1 = string, 2 = float, 3 = date, 4 = bool
					xDataRowForDT("Mandatory") = xDataRowFromDB("DateTime" & xIndex & "Mandatory")
					xDataTable.Rows.Add(xDataRowForDT)
				End If
			Next
			'add bool fields
			For xIndex = 1 To 4 '4 fields max
				If CBool(xDataRowFromDB("Bool" & xIndex & "Active")) = True Then
					xDataRowForDT = xDataTable.NewRow
					xDataRowForDT("Label") = xDataRowFromDB("Bool" & xIndex & "Label")
					xDataRowForDT("ColumnName") = "Bool" & xIndex
					xDataRowForDT("DataType") = 4 '1 = string, 2 = float, 3 = date, 4 = bool
					xDataRowForDT("Mandatory") = xDataRowFromDB("Bool" & xIndex & "Mandatory")
					xDataTable.Rows.Add(xDataRowForDT)
				End If
			Next
			' Every row is stamped with the requested SystemObjectID once all four loops are done.
			For Each xDataRowForDT In xDataTable.Rows
				xDataRowForDT("SystemObjectID") = SystemObjectID
			Next
			xDSForForm.Tables.Add(xDataTable)
			Return xDSForForm

		End Function

	End Class

End Namespace
