' Runs a work area keyed by SessionGUID for editing item suppliers and their lengths, one stored
' procedure per step. GetItemList loads items for the session. GetSupplierList and GetLengthsList
' take rows as XML and return suppliers and lengths. UpdateSuppliers and UpdateLengths write edits
' into the session. UpdateItemSuppliers applies the session for the user, and CleanUpWorkArea
' clears it. Every call carries the SessionGUID, so one value links them.
Namespace Essentials.Item
    Public Class ItemSupplier
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

        End Sub

        Public Function GetItemList(ByVal SessionGUID As String) As DataSet

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_getlist", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@SessionGUID", SessionGUID)
            GetItemList = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            ' All three getters use the data set name EssentialsItemSuppliers. Only the table name
            ' (Items, Suppliers or Lengths) tells their XML apart.
            GetItemList.DataSetName = "EssentialsItemSuppliers"

            ' With no result set, only the data set name is changed and the empty set is returned.
            If GetItemList.Tables.Count <> 0 Then
                GetItemList.Tables(0).TableName = "Items"
            End If

            Return GetItemList

        End Function

        Public Function GetSupplierList(ByVal SessionGUID As String, ByVal Items As DataSet) As DataSet

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_getsuppliers", ConnectString, True)
            db.Add("@SessionGUID", SessionGUID)
            ' GetXml writes the whole set, with its DataSetName as the root and each row under its
            ' table's name. Passing the set from GetItemList therefore sends Items rows.
            db.Add("@xml", Items.GetXml)
            GetSupplierList = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetSupplierList.DataSetName = "EssentialsItemSuppliers"

            If GetSupplierList.Tables.Count <> 0 Then
                GetSupplierList.Tables(0).TableName = "Suppliers"
            End If

            Return GetSupplierList

        End Function

        Public Sub UpdateSuppliers(ByVal SessionGUID As String, ByVal Items As DataSet)

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_updatesuppliers", ConnectString, True)
            db.Add("@SessionGUID", SessionGUID)
            db.Add("@xml", Items.GetXml)
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        Public Function GetLengthsList(ByVal SessionGUID As String, ByVal Suppliers As DataSet) As DataSet

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_getlengths", ConnectString, True)
            db.Add("@SessionGUID", SessionGUID)
            ' Expects the set from GetSupplierList, whose table is named Suppliers, so its rows
            ' serialize under that name.
            db.Add("@xml", Suppliers.GetXml)
            GetLengthsList = CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)
            GetLengthsList.DataSetName = "EssentialsItemSuppliers"

            If GetLengthsList.Tables.Count <> 0 Then
                GetLengthsList.Tables(0).TableName = "Lengths"
            End If

            Return GetLengthsList

        End Function

        Public Sub UpdateLengths(ByVal SessionGUID As String, ByVal Suppliers As DataSet)

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_updatelengths", ConnectString, True)
            db.Add("@SessionGUID", SessionGUID)
            db.Add("@xml", Suppliers.GetXml)
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' This call and GetItemList are the only session calls that also pass the user name.
        ''' </summary>
        Public Sub UpdateItemSuppliers(ByVal SessionGUID As String)

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_update", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@SessionGUID", SessionGUID)
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' Only the SessionGUID identifies the work area to clear.
        ''' </summary>
        Public Sub CleanUpWorkArea(ByVal SessionGUID As String)

            Dim db As New Support.Database("p_obj_essentials_itemsuppliers_cleanup", ConnectString, True)
            db.Add("@SessionGUID", SessionGUID)
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

    End Class
End Namespace
