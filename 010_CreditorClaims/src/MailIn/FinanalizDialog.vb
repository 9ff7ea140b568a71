Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace MailIn
''' <summary>
''' A financial analysis of the procedure (Finanaliz) as a search result opens it: its name and the
''' refinancing rate it counts with can be changed; its period is shown.
''' </summary>
Public Class FinanalizDialog
    Inherits Form

    Private ReadOnly _data As FinanalizDS
    Private ReadOnly _authorId As Guid
    Private ReadOnly _name As New TextBox With {.Width = 300}
    Private ReadOnly _rate As New TextBox With {.Width = 80}

    Public Sub New(ByVal finanalizId As Guid, ByVal manprocId As Guid, ByVal authorId As Guid)
        _data = FinanalizBO.GetById(finanalizId)
        _authorId = authorId
        Dim row = _data.Finanaliz(0)
        _name.Text = If(row.IsnameNull(), "", row.name)
        _rate.Text = If(row.Isrefinancing_rateNull(), "", row.refinancing_rate.ToString())
        Dim period As String = If(row.Isdate_startNull(), "", row.date_start.ToShortDateString()) & " – " & If(row.Isdate_finishNull(), "", row.date_finish.ToShortDateString())
        Text = "Финансовый анализ"
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Наименование:", .AutoSize = True}) : layout.Controls.Add(_name)
        layout.Controls.Add(New Label With {.Text = "Период:", .AutoSize = True}) : layout.Controls.Add(New Label With {.Text = period, .AutoSize = True})
        layout.Controls.Add(New Label With {.Text = "Ставка рефинансирования, %:", .AutoSize = True}) : layout.Controls.Add(_rate)
        Dim ok As New Button With {.Text = "OK"}
        AddHandler ok.Click, AddressOf OnOkClick
        CreditorClaims.DialogLayout.Arrange(Me, layout, ok)
    End Sub

    ''' <summary>Stores the name and the rate; a rate that is no number keeps the dialog open.</summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs)
        Dim rate As Double
        If _rate.Text.Trim() <> "" AndAlso Not Double.TryParse(_rate.Text.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), rate) Then Return
        Try
            Dim row = _data.Finanaliz(0)
            row.name = _name.Text.Trim()
            If _rate.Text.Trim() <> "" Then row.refinancing_rate = rate
            If row.IsauthorNull() AndAlso _authorId <> Guid.Empty Then row.author = _authorId
            FinanalizBO.Create(_data, New ArrayList())
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
