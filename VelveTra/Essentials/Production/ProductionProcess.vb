Namespace Essentials.Production
    ''' <summary>
    ''' Only the insert procedure is replaced. All else comes from
    ''' VelveTra.Production.ProductionProcess.
    ''' </summary>
    Public Class ProductionProcess
        Inherits VelveTra.Production.ProductionProcess

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

            StoredProcInsert = "p_obj_essentials_productionprocess_insert"

        End Sub

    End Class
End Namespace
