Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace GALRIRIX.GARTARO.WebForms.AddressForm
''' <summary>
''' Asks for an address in parts: post index, country (AddressOptions.ShowCountrySection), region
''' (from the list of regions or typed), city and street. After OK, Address holds it with the
''' region's code; its text (AddressString) stays while the parts do, else it is the parts joined.
''' </summary>
Public Class FormAddress
    Inherits Form

    Private ReadOnly _options As AddressOptions
    Private ReadOnly PostIndexBox As New TextBox With {.Width = 80, .MaxLength = 6}
    Private ReadOnly CountryBox As New TextBox With {.Width = 330}
    Private ReadOnly RegionCombo As New ComboBox With {.Width = 330}
    Private ReadOnly CityBox As New TextBox With {.Width = 330}
    Private ReadOnly StreetBox As New TextBox With {.Width = 330}

    Public Sub New(ByVal address As GALRIRIX.GARTARO.Domain.Address.Address, ByVal options As AddressOptions)
        Me.Address = If(address, New GALRIRIX.GARTARO.Domain.Address.Address())
        _options = If(options, New AddressOptions())
        Text = "Адрес"
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        RegionCombo.Items.AddRange(RegionAddressDictionary.AllAddressRegion.Select(Function(r) r.Name).ToArray())
        Dim okButton As New Button With {.Text = "ОК"}
        Dim fields As New List(Of Tuple(Of String, Control)) From {Tuple.Create("Индекс", CType(PostIndexBox, Control))}
        If _options.ShowCountrySection Then fields.Add(Tuple.Create("Страна", CType(CountryBox, Control)))
        fields.AddRange({Tuple.Create("Регион", CType(RegionCombo, Control)), Tuple.Create("Город", CType(CityBox, Control)), Tuple.Create("Улица, дом", CType(StreetBox, Control))})
        Global.CreditorClaims.DialogLayout.AddFieldsTable(Me, fields, okButton)
        AddHandler okButton.Click, AddressOf OnOkClick
        PostIndexBox.Text = Me.Address.PostIndex
        CountryBox.Text = Me.Address.Country
        RegionCombo.Text = Me.Address.Subject
        CityBox.Text = Me.Address.City
        StreetBox.Text = Me.Address.Street
    End Sub

    Public Property Address As GALRIRIX.GARTARO.Domain.Address.Address

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim regionCode = RegionAddressHelper.CodeByRegion(RegionCombo.Text, False)
        If _options.ValidateAddress AndAlso regionCode Is Nothing Then
            Alert.Warning(Me, "Выберите регион из списка.")
            Return
        End If
        Dim entered As New GALRIRIX.GARTARO.Domain.Address.Address With {
            .PostIndex = PostIndexBox.Text.Trim(), .Country = CountryBox.Text.Trim(), .Subject = RegionCombo.Text.Trim(),
            .City = CityBox.Text.Trim(), .Street = StreetBox.Text.Trim(), .RegionCode = If(regionCode, String.Empty)}
        ' An address kept as text keeps it while its parts stay as they were; changed parts are its text.
        Dim old = Address
        Dim same = Function(a As String, b As String) If(a, String.Empty).Trim() = If(b, String.Empty).Trim()
        If same(old.PostIndex, entered.PostIndex) AndAlso same(old.Country, entered.Country) AndAlso same(old.Subject, entered.Subject) AndAlso
           same(old.City, entered.City) AndAlso same(old.Street, entered.Street) Then
            entered.AddressString = old.AddressString
        Else
            entered.AddressString = entered.ToReadblestring()
        End If
        Address = entered
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
