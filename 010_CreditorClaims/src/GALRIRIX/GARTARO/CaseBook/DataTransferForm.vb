' Runs one exchange in a shown window. Once the window is shown, it subscribes to the transfer's
' message, error and finish events and only then starts the run. Messages from any thread are
' appended to the log on the UI thread. Closing the window unsubscribes the handlers and cancels a
' run that is still going.
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.CaseBook.DataTransferForm
''' <summary>
''' Runs one data exchange (the console exchange tool, through the background exchange manager)
''' and shows its messages until it ends; Result tells how it ended. Cancel stops the run.
''' </summary>
Public Class DataTransferForm
    Inherits Form

    Private ReadOnly _transfer As IAutoDataTransfer
    Private ReadOnly _settings As DataTransferSettings
    Private ReadOnly _log As New TextBox() With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly _button As New Button() With {.Dock = DockStyle.Bottom, .Text = "Отмена"}
    ''' <summary>
    ''' Set by any error message; it decides Error over Success when the run finishes.
    ''' </summary>
    Private _hasErrors As Boolean
    ''' <summary>
    ''' True once the finish event has reached the UI thread; until then, the button and closing the
    ''' window both cancel the run.
    ''' </summary>
    Private _finished As Boolean

    Public Property Result As DataTransferResult = DataTransferResult.None

    Public Sub New(settings As DataTransferSettings)
        ' Uses the shared background exchange manager as the transfer.
        Me.New(AutoDataTransferManager.Instance, settings)
    End Sub

    ''' <summary>The run of the subsidiary liability page; it runs as any other.</summary>
    Public Sub New(settings As DataTransferSettings, dbgOnly As Boolean)
        Me.New(settings)
    End Sub

    Public Sub New(transfer As IAutoDataTransfer, settings As DataTransferSettings)
        _transfer = transfer
        _settings = settings
        Controls.Add(_log)
        Controls.Add(_button)
        AddHandler _button.Click, AddressOf OnButtonClick
        Text = "Обновление данных"
        ClientSize = New Size(560, 360)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        AddHandler _transfer.MessageSent, AddressOf OnMessage
        AddHandler _transfer.ErrorSent, AddressOf OnError
        AddHandler _transfer.DataExchangeFinished, AddressOf OnFinished
        _transfer.StartDataTransfer(_settings)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveHandler _transfer.MessageSent, AddressOf OnMessage
        RemoveHandler _transfer.ErrorSent, AddressOf OnError
        RemoveHandler _transfer.DataExchangeFinished, AddressOf OnFinished
        If Not _finished Then Cancel()
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub OnMessage(message As String)
        AppendLine(message)
    End Sub

    Private Sub OnError(message As String)
        _hasErrors = True
        AppendLine(message)
    End Sub

    Private Sub AppendLine(text As String)
        ' The transfer's events may arrive off the UI thread; BeginInvoke re-enters this method
        ' there without blocking the sender.
        If InvokeRequired Then
            BeginInvoke(New Action(Of String)(AddressOf AppendLine), text)
            Return
        End If
        _log.AppendText(text & Environment.NewLine)
    End Sub

    Private Sub OnFinished()
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf OnFinished))
            Return
        End If
        _finished = True
        ' A cancel sets Result first, so it stays Cancelled; otherwise even one ErrorSent among
        ' many messages gives Error.
        If Result = DataTransferResult.None Then Result = If(_hasErrors, DataTransferResult.Error, DataTransferResult.Success)
        _button.Text = "Закрыть"
    End Sub

    Private Sub Cancel()
        ' Result is set before the transfer is asked to stop, so a finish event that follows keeps
        ' Cancelled.
        Result = DataTransferResult.Cancelled
        _transfer.CancelDataTransfer()
    End Sub

    Private Sub OnButtonClick(sender As Object, e As EventArgs)
        If Not _finished Then Cancel()
        Close()
    End Sub
End Class
End Namespace
