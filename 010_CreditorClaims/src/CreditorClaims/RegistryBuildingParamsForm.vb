' Dialog that collects the parameters for building a registry: a date, an optional former holder
' name, whether to copy the result to storage, and an optional single creditor. Every edit re-runs
' validation, which enables the OK button only while the date is valid and, in single-creditor
' mode, a creditor is chosen. The OK handler copies the control values into the public properties,
' so callers should read them only after OK has run.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.Common.Validation

Namespace CreditorClaims
Public Class RegistryBuildingParamsForm
    ''' <summary>
    ''' Assigning Nothing gives Date's default value, which stays in place if OK is never pressed or
    ''' the date never parses.
    ''' </summary>
    Public Property RegistryDate As Date = Nothing
    Public Property OldHolderName As String = String.Empty
    Public Property IsOldHolder As Boolean = False
    Public Property SaveInFM As Boolean
    Public Property CreditorID As Guid = Guid.Empty

    Private m_registry_type As Guid

    Public Sub New(ByVal RegType As Guid)
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        linkCreditors.Enabled = False

        ' This is wired by hand, but Controls_TextChanged also handles this event, so toggling the
        ' box both enables the picker and re-validates.
        AddHandler cbIsSingleCreditor.CheckedChanged, AddressOf cbIsSingleCreditor_CheckedChanged

        m_registry_type = RegType
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The notice repeats on every OK until the user ticks the box, because the setting is
        ' overwritten with the box's state each time.
        If Not Settings.Instance.DoNotShowMessageAboutCountryInRegistryBuilding Then
            Dim msg As String = String.Format("У всех кредиторов в адресе для почтовых уведомлений, адресе места жительства/местонахождения будет указана {0}.{1}" & _
                           "Если в реестре жилых помещений есть кредиторы, являющиеся иностранными лицами, то укажите наименование страны у этих кредиторов.", Settings.Instance.DefaultCountryForContact, vbCrLf)
            Dim frmMessage = New GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox(msg, Nothing, MessageBoxIcon.Information, MessageBoxButtons.OK, 450)
            frmMessage.ShowDialog(Me)
            Settings.Instance.DoNotShowMessageAboutCountryInRegistryBuilding = frmMessage.DontShowAgain
        End If

        SaveInFM = Me.cbCopyToStorage.Checked

        ' If the box is unchecked, OldHolderName keeps its previous value, the empty default,
        ' while IsOldHolder below still records the unchecked state.
        If Me.cbOldRegistryHolder.Checked Then OldHolderName = Me.txtOldRegistryHolder.Text
        ' RegistryDate keeps its previous value when the text does not parse as a date (read as the
        ' validation reads it: Mono's MaskedTextBox has no ValidateText).
        If ValidationContext.DateIsValid(txtDate, False) Then RegistryDate = Util.ParseDate(txtDate.Text, Util.DateFormat.Default)

        IsOldHolder = cbOldRegistryHolder.Checked

        ' The Tag is expected to hold the contact_id given to SetValue in linkCreditors_Selected;
        ' if the box is unchecked, CreditorID stays Guid.Empty.
        If cbIsSingleCreditor.Checked Then CreditorID = linkCreditors.Tag

    End Sub

    Private Sub cbOldRegistryHolder_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOldRegistryHolder.CheckedChanged
        txtOldRegistryHolder.Enabled = cbOldRegistryHolder.Checked
    End Sub

    Private Sub ValidateDialog()
        Dim vc = New ValidationContext(tpValidation)
        vc.ValidateDate(txtDate, False)

        ' The creditor field is required only in single-creditor mode, so an empty picker does not
        ' block OK otherwise.
        If cbIsSingleCreditor.Checked Then
            vc.ValidateRequired(linkCreditors.txtText, -1, False)
        End If

        btnOk.Enabled = vc.Validated
    End Sub

    Private Sub Controls_TextChanged(sender As Object, e As EventArgs) Handles txtDate.TextChanged, cbOldRegistryHolder.CheckedChanged, txtOldRegistryHolder.TextChanged, cbIsSingleCreditor.CheckedChanged, linkCreditors.TextChanged
        ValidateDialog()
    End Sub

    Private Sub RegistryBuildingsParams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Filling in today's date changes the text, which raises TextChanged and so runs the first
        ' validation.
        Me.txtDate.Text = GALRIRIX.GARTARO.Common.Util.GetDate(DateTime.Now, GALRIRIX.GARTARO.Common.Util.DateFormat.Default)

        Me.linkCreditors.Init(New LookupSettings("Выбор кредитора", {New RepresentativeCreditorsGrid(False, 0, ContactType.Creditor)}, TypeLookup.Default), True)

    End Sub

    Private Sub cbIsSingleCreditor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        linkCreditors.Enabled = cbIsSingleCreditor.Checked
    End Sub

    Private Sub linkCreditors_Selected(ByVal sender As UCObjectPicker, ByVal selectedRow As DataRow) Handles linkCreditors.Selected
        Dim creditor_row = CType(selectedRow, GALRIRIX.GARTARO.Data.ContactDS.ContactRow)

        linkCreditors.SetValue(creditor_row.ContactFullName, creditor_row.contact_id)
    End Sub
End Class
End Namespace
