' Lets the user pick a report date and options, then builds and opens a financial report through a
' ProcedureDocumentHandler made for the given meeting and project ids. The generate button
' validates the date, shows warnings, disables the form's controls and calls GenerateReports.
' GenerateReports gets a DocumentGenerator from the handler and subscribes to its init and step
' events. The init event opens a progress window sized by the event's count, each step advances
' it, and the Finally block closes it. On success DialogResult becomes OK; on failure the error is
' shown and the controls are enabled again.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.UIBase
Imports Interop.Datamart
Imports System.Text

Namespace CreditorClaims
Public Class ManagerFinReportForm
    ''' <summary>
    ''' Holds the date field's normal background, read in the constructor, so EnabledCreation can
    ''' restore it once an invalid date is corrected.
    ''' </summary>
    Private ReadOnly _initialMTBprojectColor As Color
    Private ReadOnly _controller As ProcedureDocumentHandler
    ''' <summary>
    ''' Stays Nothing until the generator raises its init event, which is why the step handler and
    ''' the Finally block check it.
    ''' </summary>
    Private _transaktion As FormProgressBar = Nothing

    Public ReadOnly Property IsAddMailOut As Boolean
        Get
            Return If(Me.cbAddToMailOut IsNot Nothing, Me.cbAddToMailOut.Checked, False)
        End Get
    End Property

#Region "Constructors"

    Public Sub New(meetingId As Guid, isProjectId As Guid)
        _controller = New ProcedureDocumentHandler(meetingId, isProjectId, Me)
        InitializeComponent()
        InitializeControls()
        ' Defaults the report date to today in day.month.year form.
        Me.mtbReportDate.Text = Date.Now.Date.ToString("dd.MM.yyyy")
        _initialMTBprojectColor = Me.mtbReportDate.BackColor
        ' The signature option is offered only when the handler reports a sign image; otherwise it
        ' is unchecked and locked.
        If _controller.HasSignImage Then
            Me.cbShowManagerSign.Enabled = True
            Me.cbShowManagerSign.Checked = True
        Else
            Me.cbShowManagerSign.Checked = False
            Me.cbShowManagerSign.Enabled = False
        End If
    End Sub

#End Region

#Region "DpiChanged"

    Private Sub InitializeControls()
        Dim factor = 1F
        Using g = CreateGraphics()
            ' Ratio to the 96 DPI baseline, e.g. 144 DPI gives 1.5; re-centering runs only when
            ' the ratio is not exactly 1.
            factor = g.DpiX / 96F
        End Using
        If factor <> 1F Then
            DpiChanged(tblReportDate)
        End If
    End Sub

    Private Sub DpiChanged(tbl As TableLayoutPanel)
        ' Each child's top margin is set so its centre sits at half the tallest child's height
        ' plus margins; e.g. a tallest value of 30 gives a middle of 15, so a 20-pixel control
        ' gets a top margin of 5.
        Dim middle = GetMiddleHeight(tbl)
        For Each item As Control In tbl.Controls
            SetMarginTop(CInt(middle - (item.Height / 2)), item)
        Next
    End Sub

    Private Function GetMiddleHeight(tbl As TableLayoutPanel) As Integer
        ' With no child controls the result is CInt(-0.5), which rounds to 0.
        Dim maxHeight As Integer = -1
        For Each item As Control In tbl.Controls
            Dim itemHeight = GetHeightWithMargins(item)
            If maxHeight < itemHeight Then
                maxHeight = itemHeight
            End If
        Next
        Return CInt(maxHeight / 2)
    End Function

    Private Sub SetMarginTop(top As Integer, item As Control)
        Dim margin = item.Margin
        item.Margin = New Padding(margin.Left, top, margin.Right, margin.Bottom)
    End Sub

    Private Function GetHeightWithMargins(item As Control) As Integer
        Return item.Height + item.Margin.Vertical
    End Function

#End Region

#Region "EventHandlers"

    Private Sub GenerateManagerReport(sender As System.Object, e As EventArgs) Handles btnGenerate.Click
        Dim isValid = Validation.ValidationContext.DateIsValid(mtbReportDate, False)
        EnabledCreation(isValid)
        If isValid Then
            TransferSumsWarning.ShowTransferSumsWarning(Me)
            Dim selectedDate = Date.MinValue
            ' Shown only when the text parses and the handler reports an appeal after that date;
            ' generation still goes ahead.
            If Date.TryParse(mtbReportDate.Text, selectedDate) AndAlso _controller.HasAppealAfter(selectedDate) Then ShowAppendDataWarning()
            EnableForm(False, Me)
            GenerateReports()
            ' Runs whether or not generation succeeded, because GenerateReports catches its own
            ' exceptions.
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.FinancialReportDS)
        Else
            ' Keeps the dialog open after an invalid date, with the field showing the bad-value
            ' colour.
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub EnableForm(changed As Boolean, ctrl As Control)
        ' Only direct children are toggled, and a disabled parent also blocks input to its nested
        ' controls.
        For Each item As Control In ctrl.Controls
            item.Enabled = changed
        Next
    End Sub

    Private Sub EnabledCreation(changed As Boolean)
        If changed Then
            mtbReportDate.BackColor = _initialMTBprojectColor
        Else
            mtbReportDate.BackColor = Validation.ValidationContext.GetBadValueColor()
        End If
    End Sub

    Private Sub ShowAppendDataWarning()
        Dim builder = New StringBuilder
        builder.AppendFormat("Отчет будет сформирован на {0}. ", mtbReportDate.Text)
        builder.Append("Рекомендуем проверить корректность отображения данных в таблице ")
        builder.Append("""Информация о жалобах на действия (бездействие) арбитражного управляющего"".")
        Alert.Info(Me, builder.ToString)
    End Sub

    Private Sub GenerateReports()
        Dim reporter As DocumentGenerator = Nothing
        Try
            ' Falls back to the current moment if parsing fails, although the caller has already
            ' validated the text.
            Dim selectedDate = Date.Now
            Date.TryParse(mtbReportDate.Text, selectedDate)
            reporter = _controller.CreateGenerator(selectedDate)
            AddHandler reporter.DocumentGeneratorInit, AddressOf reporter_DocumentGeneratorInit
            AddHandler reporter.DocumentGeneratorStep, AddressOf reporter_DocumentGeneratorStep
            ' The checkbox states are passed straight to the handler, which decides on saving,
            ' mail-out and the signature.
            _controller.GenerateAndOpenDocument(reporter, cbSaveToFM.Checked, cbAddToMailOut.Checked, cbShowManagerSign.Checked)
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            EnableForm(True, Me)
            Me.DialogResult = DialogResult.None
        Finally
            ' Handlers are detached and the window closed only when the progress window exists,
            ' that is, when the init event fired.
            If reporter IsNot Nothing AndAlso _transaktion IsNot Nothing Then
                RemoveHandler reporter.DocumentGeneratorInit, AddressOf reporter_DocumentGeneratorInit
                RemoveHandler reporter.DocumentGeneratorStep, AddressOf reporter_DocumentGeneratorStep
                _transaktion.Close()
                _transaktion.Dispose()
                _transaktion = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Progress Bar"

    Private Sub reporter_DocumentGeneratorInit(sender As Object, e As DocumentGeneratorInitEventArgs)
        ' The progress range comes from the count the generator reports at init.
        _transaktion = New FormProgressBar(e.Count)
        _transaktion.Text = "Генерация документа"
        _transaktion.Show(Me)
        _transaktion.ProgressBar.Value = 0
    End Sub


    Private Sub reporter_DocumentGeneratorStep(ByVal sender As Object, ByVal e As System.EventArgs)
        If _transaktion IsNot Nothing Then
            _transaktion.MakeStep()
        End If
    End Sub

#End Region

End Class
End Namespace
