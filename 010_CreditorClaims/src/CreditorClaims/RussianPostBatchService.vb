' Static wrapper around the RussianPostAPI client for mail registry batches. It creates a batch
' from shipment ids, checks it in, removes shipments, sets the sending date, downloads and unpacks
' the batch files, writes shipment costs back through the BO classes and lists shipping points.
' The shared constructor sets up the logger and calls RussianPostService.ApplyTokens once, before
' any member runs. Each call creates a fresh API instance. Failures are logged with their message
' and rethrown as a new Exception that carries only a fixed Russian text; SetBatchSendingDate is
' the exception, letting errors pass straight through.
Imports System.IO
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics.RussianPost
Imports GALRIRIX.GARTARO.Analytics.RussianPost.Models
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail

Namespace CreditorClaims
Public Class RussianPostBatchService
    Private Shared logger As ILog

    Shared Sub New()
        logger = LogManager.GetLogger(GetType(RussianPostBatchService))
        ' Runs once, before the first member is used, so every API call below is made after the
        ' tokens are applied.
        RussianPostService.ApplyTokens()
    End Sub

    Public Shared Function CreateRussianPostBatch(ByVal listIds As List(Of Integer), ByVal registryId As Guid,
                                         ByVal sendingDate As DateTime) As BatchResponse
        ' Created up front so the catch block has something to serialize. If CreateBatch itself
        ' throws, the logged JSON is this empty response.
        Dim response = New BatchResponse()
        Try
            Dim listIdsJson As String = JsonFunctions.WriteToString(listIds)
            Dim postApi As RussianPostAPI = New RussianPostAPI()
            ' Sends the ids as a JSON array and the date as a zero-padded year-month-day string;
            ' day 5 of month 3 ends in "-03-05".
            response = postApi.CreateBatch(listIdsJson, sendingDate.ToString("yyyy-MM-dd"))

            ' Stores only the first returned batch id against the registry. With an empty result
            ' nothing is saved, but the response is still returned.
            If (response.result_ids.Count > 0) Then MailRegistryBO.UpdateRussianPostIdByRegistryId(response.result_ids(0).ToString(), registryId)
        Catch ex As Exception
            Dim batchResponseText = JsonFunctions.WriteToString(response)
            logger.ErrorFormat("Ошибка создания партии: {0}", batchResponseText)

            ' The original exception is not attached here, so callers see only this text and the
            ' details exist only in the log.
            Throw New Exception("Ошибка создания партии")
        End Try

        Return response
    End Function

    Public Shared Function CheckinBatch(ByVal batchName As String) As CheckinResponse
        Try

            Return New RussianPostAPI().BatchCheckin(batchName)
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при подготовке и отправке электронной формы Ф103: {0}", ex.Message)

            Throw New Exception("Ошибка при подготовке и отправке электронной формы Ф103")
        End Try
    End Function

    Public Shared Function RemoveShipmentsFromBatch(ByVal listIds As List(Of Integer)) As ShipmentResponse
        Dim shipmentsResponse = New ShipmentResponse()

        Try

            Dim listIdsJson As String = JsonFunctions.WriteToString(listIds)
            Dim postApi As RussianPostAPI = New RussianPostAPI()
            shipmentsResponse = postApi.DeleteShipmentsFromBatch(listIdsJson)
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при удалении отправления из партии {0}", ex.Message)

            Throw New Exception("Ошибка при удалении отправления из партии")
        End Try

        Return shipmentsResponse
    End Function

    Public Shared Sub SetBatchSendingDate(ByVal batchName As String, ByVal day As Integer, ByVal month As Integer,
                                               ByVal year As Integer)
        Dim postApi As RussianPostAPI = New RussianPostAPI()
        ' There is no Try here: API errors reach the caller unwrapped and unlogged.
        postApi.SetSendingDateForBatch(batchName, day, month, year)
    End Sub

    Public Shared Function DownloadBatchFiles(ByVal registryId As Guid, ByVal batchName As String, ByVal sendingDate As String) _
            As Boolean
        Dim zipFile As String = String.Empty
        Dim extractResult_ As Boolean = False
        Dim extractPath As String = String.Empty

        Try
            Dim postApi As RussianPostAPI = New RussianPostAPI()
            Dim directoryPath As String = RussianPostService.GetRegistryFolder(registryId)
            ' An empty string means no archive was saved, so extraction is skipped and the method
            ' returns False.
            zipFile = postApi.GetZipFilesForBatch(directoryPath, batchName, sendingDate)

            If (zipFile <> String.Empty) Then
                Dim zipArchive As String = zipFile
                extractPath = Path.Combine(directoryPath, batchName)
                extractResult_ = RussianPostService.ExtractArchive(zipArchive, extractPath)

                ' The archive is deleted only after a successful extract, so a failed extraction
                ' leaves the zip in the registry folder.
                If (extractResult_ = True) Then File.Delete(zipArchive)
            End If

            If (extractResult_ = True) Then
                Dim message As String = String.Format("Файлы успешно сохранёны в: {0}{1}{1}Открыть папку с файлами?",
                                                      extractPath, vbCrLf)

                ' This is an interactive step. A Yes/No dialog appears, with a blank line before
                ' the question from the doubled vbCrLf, and on Yes the folder opens through
                ' Process.Start.
                If (Alert.YesNo(Nothing, message, "")) Then Process.Start(extractPath)
            End If
        Catch ex As Exception
            logger.ErrorFormat("Ошибка получения файлов: {0}", ex.Message)

            Throw New Exception("Ошибка получения файлов")
        End Try

        Return extractResult_
    End Function

    Public Shared Function SyncBatchShipments(ByVal batchName As String, ByVal registryCardIds As String,
                                                   ByVal comments As String, ByVal registryId As Guid) _
            As List(Of ShipmentRequest)
        Dim ordersFromBatch As List(Of ShipmentRequest) = New List(Of ShipmentRequest)()

        Try
            Dim postApi As RussianPostAPI = New RussianPostAPI()
            ordersFromBatch = postApi.GetShipmentsByBatchName(batchName)
            Dim batchInfo As Batch = postApi.GetBatchByName(batchName)
            Dim summ As Double = 0.0

            For Each shipment As ShipmentRequest In ordersFromBatch
                ' Costs arrive in hundredths of a rouble. For example, 15000 without VAT plus 3000
                ' VAT gives 18000, which is stored for the shipment as 180.0.
                Dim mailAmount As Double = shipment.total_rate_wo_vat + shipment.total_vat
                MailOutBO.UpdateRussianPostInfoByRussianPostId(shipment.barcode, mailAmount / 100.0, CStr(shipment.id))
                ' The total is summed in hundredths and divided once after the loop, so the
                ' registry gets the same rouble total as the per-shipment values.
                summ += mailAmount
            Next

            summ /= 100.0

            ' Builds the header from the batch record. For batch 12 with 3 shipments totalling
            ' 540, it gives "№12 Сдача в <office> - <date> 3 отправления 540 руб.".
            Dim headerInfo As String = String.Format("№{0} Сдача в {1} - {2} {3} отправления {4} руб.", batchInfo.batch_name,
                                                    batchInfo.postoffice_name, batchInfo.list_number_date, batchInfo.shipment_count,
                                                    summ.ToString())

            ' The registry receives the rouble total and the header. Card ids and comments are
            ' passed through unchanged from the caller.
            MailRegistryBO.UpdateRussianPostInfoByRegistryId(summ, headerInfo, registryCardIds, comments, registryId)
        Catch ex As Exception
            logger.ErrorFormat("Ошибка получения заказов партии: {0}", ex.Message)

            Throw New Exception("Ошибка получения заказов партии")
        End Try

        Return ordersFromBatch
    End Function

    Public Shared Function LoadShippingPoints() As List(Of UserShippingPoint)
        Try
            Return New RussianPostAPI().GetUserShippingPoints()
        Catch ex As Exception
            logger.ErrorFormat("Ошибка при получении списка отделений приёма: {0}", ex.Message)

            Throw New Exception("Ошибка при получении списка отделений приёма")
        End Try
    End Function
End Class
End Namespace
