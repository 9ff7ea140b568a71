' Edits a passport in a fixed dialog and hands it back through PassportInfo once OK is pressed.
' The constructor builds the field rows and loads the boxes from the given passport. OnOkClick
' reads both dates with ReadDate and stops while either is invalid. Otherwise it builds a new
' PassportInfo from the boxes and closes the dialog with OK.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Domain.PassportDocument

Namespace GARTARO.Data.CS.PassportDocument.Forms
''' <summary>
''' Edits a passport: series, number, issuer, code and date of issue, and (unless isShortMode) the
''' birth date and place. After OK, PassportInfo holds the entered passport.
''' </summary>
Public Class PassportDocumentForm
    Inherits Form

    Private ReadOnly SerialBox As New MaskedTextBox With {.Mask = "0000", .Width = 60}
    Private ReadOnly NumberBox As New MaskedTextBox With {.Mask = "000000", .Width = 80}
    Private ReadOnly GivenByBox As New TextBox With {.Width = 330}
    Private ReadOnly GivenCodeBox As New MaskedTextBox With {.Mask = "000-000", .Width = 80}
    Private ReadOnly GivenDateBox As New MaskedTextBox With {.Mask = "00\.00\.0000", .Width = 90}
    Private ReadOnly BirthDateBox As New MaskedTextBox With {.Mask = "00\.00\.0000", .Width = 90}
    Private ReadOnly BirthPlaceBox As New TextBox With {.Width = 330}

    ''' <summary>token and supportIsActive are those of the passport check service, which is not reached from here.</summary>
    Public Sub New(ByVal passport As PassportInfo, ByVal token As String, ByVal supportIsActive As Boolean, ByVal isShortMode As Boolean)
        ' A Nothing passport is replaced by an empty one, so the box filling below never reads
        ' through Nothing.
        PassportInfo = If(passport, New PassportInfo())
        Text = "Паспорт"
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        Dim okButton As New Button With {.Text = "ОК"}
        Dim fields As New List(Of Tuple(Of String, Control)) From {
            Tuple.Create("Серия", CType(SerialBox, Control)), Tuple.Create("Номер", CType(NumberBox, Control)),
            Tuple.Create("Кем выдан", CType(GivenByBox, Control)), Tuple.Create("Код подразделения", CType(GivenCodeBox, Control)),
            Tuple.Create("Дата выдачи", CType(GivenDateBox, Control))}
        ' In short mode the birth boxes get no row, but they are still filled below and still read
        ' on OK, so the stored birth date and place pass through unchanged.
        If Not isShortMode Then
            fields.Add(Tuple.Create("Дата рождения", CType(BirthDateBox, Control)))
            fields.Add(Tuple.Create("Место рождения", CType(BirthPlaceBox, Control)))
        End If
        Global.CreditorClaims.DialogLayout.AddFieldsTable(Me, fields, okButton)
        AddHandler okButton.Click, AddressOf OnOkClick
        SerialBox.Text = PassportInfo.Serial
        NumberBox.Text = PassportInfo.Number
        GivenByBox.Text = PassportInfo.GivenBy
        GivenCodeBox.Text = PassportInfo.GivenCode
        ' The dd.MM.yyyy text fits the 00.00.0000 mask and is the exact format ReadDate parses, so
        ' an untouched date returns unchanged.
        GivenDateBox.Text = If(PassportInfo.GivenDate.HasValue, PassportInfo.GivenDate.Value.ToString("dd.MM.yyyy"), String.Empty)
        BirthDateBox.Text = If(PassportInfo.BirthDate.HasValue, PassportInfo.BirthDate.Value.ToString("dd.MM.yyyy"), String.Empty)
        BirthPlaceBox.Text = PassportInfo.BirthPlace
    End Sub

    Public Property PassportInfo As PassportInfo

    ''' <summary>The box's date; Nothing when it is empty; False when it holds no valid date.</summary>
    Private Shared Function ReadDate(ByVal box As MaskedTextBox, ByRef value As Nullable(Of Date)) As Boolean
        value = Nothing
        ' An empty masked box still holds its literal dots, so they are removed before testing for
        ' blank; a blank box gives True with Nothing.
        If Not box.MaskFull AndAlso box.Text.Replace(".", "").Trim() = String.Empty Then Return True
        Dim parsed As Date
        ' A partly typed or impossible date such as 31.02.2020 fails the exact parse and gives
        ' False.
        If Not Date.TryParseExact(box.Text, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, parsed) Then Return False
        value = parsed
        Return True
    End Function

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim givenDate, birthDate As Nullable(Of Date)
        ' While DialogResult stays unset the modal form stays open, so the user can correct the
        ' date.
        If Not ReadDate(GivenDateBox, givenDate) OrElse Not ReadDate(BirthDateBox, birthDate) Then
            Alert.Warning(Me, "Введённое значение не является датой")
            Return
        End If
        ' A new object replaces the old one, so the passport passed to the constructor is never
        ' modified.
        PassportInfo = New PassportInfo With {
            .Serial = SerialBox.Text.Trim(), .Number = NumberBox.Text.Trim(), .GivenBy = GivenByBox.Text.Trim(),
            .GivenCode = If(GivenCodeBox.MaskCompleted, GivenCodeBox.Text, String.Empty),
            .GivenDate = givenDate, .BirthDate = birthDate, .BirthPlace = BirthPlaceBox.Text.Trim()}
        ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
