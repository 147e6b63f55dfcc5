Namespace Essentials.Item
    ''' <summary>
    ''' Only insert, update and import are switched to the Essentials procedures. Everything else
    ''' comes from VelveTra.Item.ItemPriceUnit.
    ''' </summary>
    Public Class ItemPriceUnit
        Inherits VelveTra.Item.ItemPriceUnit

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

            StoredProcInsert = "p_obj_essentials_ItemPriceUnit_insert"
            StoredProcUpdate = "p_obj_essentials_ItemPriceUnit_update"
            StoredProcImport = "p_obj_essentials_ItemPriceUnit_Import"

        End Sub

    End Class
End Namespace
