Namespace Interop.Datamart
''' <summary>
''' Sends the program's usage statistics to the statistics service (RamsUrl) under the licence's
''' contract number and token; the start screens hand it these from the licence.
''' </summary>
Public Class DMStatisticSender

    Private Shared ReadOnly _instance As New DMStatisticSender()

    Public Shared ReadOnly Property Instance As DMStatisticSender
        Get
            Return _instance
        End Get
    End Property

    Public Property ContractNumber As String
    Public Property Token As String
    Public Property RamsUrl As String

    Private Sub New()
    End Sub

    ''' <summary>Counts a use of the section for the debtor (his INN, OGRN and SNILS).</summary>
    Public Sub SendStatistic(conn As Common.DbConnection, debtorId As Guid, section As DMStatisticSections)
        Dim ds = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(debtorId)
        If ds.Deptor.Count = 0 Then
            SendStatistic("", "", "", section)
        Else
            Dim row = ds.Deptor(0)
            SendStatistic(If(row.IsinnNull, "", row.inn), If(row.IsogrnNull, "", row.ogrn), If(row.IssnilsNull, "", row.snils), section)
        End If
    End Sub

    ''' <summary>Posts the use of the section (with the three identifying strings) to RamsUrl in the
    ''' background; nothing is sent without a service address or a licence token.</summary>
    Public Sub SendStatistic(first As String, second As String, third As String, section As DMStatisticSections)
        If String.IsNullOrEmpty(RamsUrl) OrElse String.IsNullOrEmpty(Token) Then Return
        Dim body = Newtonsoft.Json.JsonConvert.SerializeObject(New With {
            .contract_number = ContractNumber, .token = Token, .section = CInt(section),
            .inn = first, .ogrn = second, .snils = third, .date = Date.Now})
        Threading.Tasks.Task.Run(
            Sub()
                Try
                    Using client As New Net.WebClient()
                        client.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                        client.Encoding = Text.Encoding.UTF8
                        client.UploadString(RamsUrl, body)
                    End Using
                Catch ex As Exception
                    log4net.LogManager.GetLogger(GetType(DMStatisticSender)).Warn("Statistics not sent", ex)
                End Try
            End Sub)
    End Sub

End Class
End Namespace
