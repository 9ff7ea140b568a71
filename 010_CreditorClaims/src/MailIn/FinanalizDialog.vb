Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace MailIn
''' <summary>
''' A financial analysis of the procedure (Finanaliz) as a search result or the section opens it: its
''' name and the refinancing rate it counts with can be changed; its period is shown. Opened with
''' Guid.Empty it makes a new analysis: its period and step (months) give the dates of its figures.
''' </summary>
Public Class FinanalizDialog
    Inherits Form

    Private ReadOnly _data As FinanalizDS
    Private ReadOnly _authorId As Guid
    Private ReadOnly _name As New TextBox With {.Width = 300}
    Private ReadOnly _rate As New TextBox With {.Width = 80}
    Private ReadOnly _isNew As Boolean
    Private ReadOnly _start As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Name = "dtpStart", .Width = 100}
    Private ReadOnly _finish As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Name = "dtpFinish", .Width = 100}
    Private ReadOnly _step As New NumericUpDown With {.Minimum = 1, .Maximum = 12, .Value = 3, .Name = "numStep", .Width = 50}

    Public Sub New(ByVal finanalizId As Guid, ByVal manprocId As Guid, ByVal authorId As Guid)
        _isNew = finanalizId = Guid.Empty
        _data = If(_isNew, New FinanalizDS(), FinanalizBO.GetById(finanalizId))
        _authorId = authorId
        If _isNew Then
            Dim added = _data.Finanaliz.NewFinanalizRow()
            added.finanaliz_id = Guid.NewGuid()
            added.manproc_id = manprocId
            added.name = "Финансовый анализ"
            added.date_created = Date.Now
            added.unit = 1000
            _data.Finanaliz.AddFinanalizRow(added)
            _start.Value = New Date(Date.Today.Year - 3, 1, 1)
            _finish.Value = New Date(Date.Today.Year, 1, 1)
        End If
        _name.Name = "txtName"
        _rate.Name = "txtRate"
        Dim row = _data.Finanaliz(0)
        _name.Text = If(row.IsnameNull(), "", row.name)
        ' The rate is typed in percent and stored as a fraction (0.075 for 7.5), as VUGenerator reads it.
        _rate.Text = If(row.Isrefinancing_rateNull(), "", Math.Round(100 * row.refinancing_rate, 4).ToString())
        Dim period As String = If(row.Isdate_startNull(), "", row.date_start.ToShortDateString()) & " – " & If(row.Isdate_finishNull(), "", row.date_finish.ToShortDateString())
        Text = "Финансовый анализ"
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Наименование:", .AutoSize = True}) : layout.Controls.Add(_name)
        If _isNew Then
            Dim dates As New FlowLayoutPanel With {.AutoSize = True}
            dates.Controls.AddRange(New Control() {_start, New Label With {.Text = "–", .AutoSize = True}, _finish})
            layout.Controls.Add(New Label With {.Text = "Период:", .AutoSize = True}) : layout.Controls.Add(dates)
            layout.Controls.Add(New Label With {.Text = "Шаг, месяцев:", .AutoSize = True}) : layout.Controls.Add(_step)
        Else
            layout.Controls.Add(New Label With {.Text = "Период:", .AutoSize = True}) : layout.Controls.Add(New Label With {.Text = period, .AutoSize = True})
        End If
        layout.Controls.Add(New Label With {.Text = "Ставка рефинансирования, %:", .AutoSize = True}) : layout.Controls.Add(_rate)
        Dim ok As New Button With {.Text = "OK", .Name = "btnOk"}
        AddHandler ok.Click, AddressOf OnOkClick
        CreditorClaims.DialogLayout.Arrange(Me, layout, ok)
    End Sub

    ''' <summary>Stores the name and the rate (a new analysis its period too, with the rows of its figures); a rate that is empty or no number keeps the dialog open.</summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs)
        Dim rate As Double
        If Not Double.TryParse(_rate.Text.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), rate) Then Return
        Try
            Dim row = _data.Finanaliz(0)
            row.name = _name.Text.Trim()
            row.refinancing_rate = rate / 100
            If row.IsauthorNull() AndAlso _authorId <> Guid.Empty Then row.author = _authorId
            If _isNew Then
                If _finish.Value.Date < _start.Value.Date Then Return
                row.date_start = _start.Value.Date
                row.date_finish = _finish.Value.Date
                row._step = CInt(_step.Value)
            End If
            FinanalizBO.Create(_data, New ArrayList())
            If _isNew Then FinanalizDataBO.Create(NewFigures(row))
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>The rows of the new analysis' figures, one a date from its start to its finish by its step (all figures 0).</summary>
    Private Shared Function NewFigures(ByVal analysis As FinanalizDS.FinanalizRow) As FinanalizDataDS
        Dim figures As New FinanalizDataDS()
        Dim pick = analysis.date_start
        While pick <= analysis.date_finish
            Dim data = figures.FinanalizData.NewFinanalizDataRow()
            For Each column As DataColumn In figures.FinanalizData.Columns
                If column.DataType Is GetType(Double) Then data(column) = 0.0
            Next
            data.data_id = Guid.NewGuid()
            data.finanaliz_id = analysis.finanaliz_id
            data.date_pick = pick
            figures.FinanalizData.AddFinanalizDataRow(data)
            pick = pick.AddMonths(analysis._step)
        End While
        Return figures
    End Function
End Class
End Namespace
