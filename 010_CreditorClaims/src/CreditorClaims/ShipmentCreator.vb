' Turns outgoing-mail rows into Russian Post shipment orders and submits them in one batch. Each
' row is combined with the cleaned address whose id equals its mail_id, plus notice, payment and
' return settings, to form a request. If the API accepts some orders and rejects others, the
' accepted ones are deleted, so a batch is never left partly created. The shared constructor
' applies the stored tokens before the first call.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Analytics.RussianPost
Imports GALRIRIX.GARTARO.Analytics.RussianPost.Models

Namespace CreditorClaims
Public Class ShipmentCreator

#Region "Properties"

    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ShipmentCreator))

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once per application domain, before the first use of this class, so the tokens reflect
    ''' the credentials stored at that moment.
    ''' </summary>
    Shared Sub New()
        RussianPostService.ApplyTokens()
    End Sub

#End Region

    Public Shared Function CreateShipments(mailOutRows As List(Of MailOutDS.MailOutRow), cleanAddresses As List(Of CleanAddressResponse), noticeType As String, orderSuffix As String, postOfficeCode As String, paymentMethod As String, returnKind As Global.Correspondence.PostTracking.ReturnKind) As Models.ShipmentResponse
        Try
            Dim shipmentRequestList As List(Of ShipmentRequest) = New List(Of ShipmentRequest)
            For Each action As MailOutDS.MailOutRow In mailOutRows
                ' The order number is "mail_number@suffix"; for example, row 15 with suffix "A"
                ' gives "15@A".
                Dim index As String = String.Format("{0}@{1}", action.mail_number, orderSuffix)
                shipmentRequestList.Add(BuildShipmentRequest(action, cleanAddresses, noticeType, index, postOfficeCode, paymentMethod, returnKind))
            Next

            Dim shipment_response As Models.ShipmentResponse = RussianPostAPI.CreateShipment(Newtonsoft.Json.JsonConvert.SerializeObject(shipmentRequestList))

            ' For a mixed result, the accepted ids are deleted and Nothing is returned. A response
            ' that contains only errors is still returned to the caller.
            If shipment_response.ResultIdList.Any AndAlso shipment_response.ErrorList.Any Then
                RussianPostAPI.DeleteShipments(Newtonsoft.Json.JsonConvert.SerializeObject(shipment_response.ResultIdList))
                Return Nothing
            Else
                Return shipment_response
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка создания заказа: {0}", ex.Message)
            Throw New Exception("Ошибка создания заказа")
        End Try
    End Function

    ''' <summary>
    ''' The cleaned address is looked up by matching its id to mail_id.ToString, the same key used
    ''' when the address requests were built.
    ''' </summary>
    Private Shared Function BuildShipmentRequest(mailRow As MailOutDS.MailOutRow, cleanAddresses As List(Of CleanAddressResponse), noticeType As String, orderNumber As String, postOfficeCode As String, paymentMethod As String, returnKind As Global.Correspondence.PostTracking.ReturnKind) As ShipmentRequest
        Dim trx As MailOutDS.MailOutRow = mailRow
        Dim addressCleaned As CleanAddressResponse = cleanAddresses.FirstOrDefault(Function(response) response.id = trx.mail_id.ToString)

        Dim shipmentRequest As ShipmentRequest = New ShipmentRequest()

        ' Unrecognized notice types leave both notice flags at their defaults.
        Select Case noticeType
            Case "simple_notice"
                shipmentRequest.with_simple_notice = True
            Case "order_notice"
                shipmentRequest.with_order_of_notice = True
            Case Else
                'nothing
        End Select

        ' The declared amount is sent multiplied by 100, so 150.25 becomes 15025. An empty payment
        ' method defaults to cashless for declared-value mail and to stamp for ordered mail.
        If Convert.ToDouble(trx.declared_amount) <> 0D Then
            shipmentRequest.insr_value = Convert.ToInt32(trx.declared_amount * 100)
            shipmentRequest.mail_category = "WITH_DECLARED_VALUE"
            If String.IsNullOrEmpty(paymentMethod) Then
                paymentMethod = "cashless"
            End If
        Else
            shipmentRequest.mail_category = "ORDERED"
            If String.IsNullOrEmpty(paymentMethod) Then
                paymentMethod = "stamp"
            End If
        End If

        ' An unrecognized payment method leaves payment_method unset in the request.
        Select Case paymentMethod
            Case "franking"
                shipmentRequest.payment_method = CType(RussianPostPaymentMethods.CustomerLeneraGiroAccount, RussianPostPaymentMethods).ToString()
            Case "stamp"
                shipmentRequest.payment_method = CType(RussianPostPaymentMethods.Stamp, RussianPostPaymentMethods).ToString()
            Case "online_payment_mark"
                shipmentRequest.payment_method = CType(RussianPostPaymentMethods.OnlinePaymentMark, RussianPostPaymentMethods).ToString()
            Case "cashless"
                shipmentRequest.payment_method = CType(RussianPostPaymentMethods.Cashless, RussianPostPaymentMethods).ToString()
            Case Else
                'nothing
        End Select

        shipmentRequest.NoReturn = Global.Correspondence.PostTracking.ToReturnFlag(returnKind)

        shipmentRequest.envelope_type = trx.type_envelope
        shipmentRequest.recipient_name = trx.sender

        shipmentRequest.mail_direct = 643

        ' Every destination address field is copied from the cleaned response, not from the row's
        ' original address text.
        shipmentRequest.address_type_to = addressCleaned.address_type
        shipmentRequest.index_to = CInt(addressCleaned.index)
        shipmentRequest.region_to = addressCleaned.region
        shipmentRequest.location_to = addressCleaned.location
        shipmentRequest.area_to = addressCleaned.area
        shipmentRequest.place_to = addressCleaned.place
        shipmentRequest.street_to = addressCleaned.street
        shipmentRequest.num_address_type_to = addressCleaned.num_address_type
        shipmentRequest.house_to = addressCleaned.house
        shipmentRequest.letter_to = addressCleaned.letter
        shipmentRequest.room_to = addressCleaned.room
        shipmentRequest.slash_to = addressCleaned.slash
        shipmentRequest.building_to = addressCleaned.building
        shipmentRequest.corpus_to = addressCleaned.corpus
        shipmentRequest.office_to = addressCleaned.office

        shipmentRequest.mass = trx.weight

        shipmentRequest.mail_type = "LETTER"
        shipmentRequest.order_num = orderNumber
        shipmentRequest.postOfficeCode = postOfficeCode
        ' A null comment column is sent as an empty string.
        shipmentRequest.comment = If(trx.Isrussian_post_commentNull, String.Empty, trx.russian_post_comment)

        Return shipmentRequest
    End Function

End Class
End Namespace
