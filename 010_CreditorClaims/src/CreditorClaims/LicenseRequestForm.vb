' A Windows Forms dialog lists licenses and saves a registration request for the checked ones to a
' file. On load it binds the license list and checks every license that is unregistered or
' expired. The ItemCheck handler keeps the save button enabled only while at least one item is
' checked. Saving asks for a path and writes the text from GetRequestText, which passes each
' checked license to LicenseService.AddManager and builds XML from the results.
Imports log4net
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class LicenseRequestForm
    Private Shared log As ILog = LogManager.GetLogger(GetType(LicenseRequestForm))

    ' ******************************************************************************
    '
    Public Sub New()
        MyBase.new()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    ' ******************************************************************************
    '
    Private Sub FormInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Cursor = Cursors.WaitCursor

        Try
            lbLicense.BeginUpdate()
            lbLicense.DataSource = LicenseService.GetLicenseList(True)

            For niPos As Integer = 0 To lbLicense.Items.Count - 1
                With DirectCast(lbLicense.Items(niPos), LicenseInfo)
                    ' A license is checked when it is not registered or has expired. For example,
                    ' a registered but expired license is checked, and a registered, current
                    ' license is not.
                    lbLicense.SetItemChecked(niPos, Not .IsRegistered OrElse .IsExpired)
                End With
            Next
            lbLicense.EndUpdate()

            ' Sets the button from the final checked count, since it is not reset anywhere else
            ' before the user acts.
            btnCPToFile.Enabled = (lbLicense.CheckedItems.Count > 0)

            Left += 100
            Top += 60
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ' ******************************************************************************
    '
    Private Sub lbLicense_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbLicense.ItemCheck
        ' ItemCheck fires before the new state is applied, so CheckedItems.Count still holds the
        ' old count. It is adjusted by one to get the new count: unchecking the only checked item
        ' gives 1 - 1 = 0, which disables the button.
        Dim bits As Integer = lbLicense.CheckedItems.Count

        If e.NewValue = CheckState.Checked Then
            bits += 1
        Else
            bits -= 1
        End If

        btnCPToFile.Enabled = (bits > 0)
    End Sub

    ' ******************************************************************************
    '
    Private Sub btnCPToFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles btnCPToFile.Click
        Try
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            SaveFileDialog.FileName = "Запрос на регистрацию"

            If SaveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Using stream As IO.StreamWriter = IO.File.CreateText(SaveFileDialog.FileName)
                    stream.Write(GetRequestText())
                    stream.Close()
                End Using
            End If
        Catch
            ' Any exception from the dialog or from writing the file becomes a warning instead of
            ' propagating.
            Alert.Warning(Me, "Ошибка сохранения данных в файл")
        End Try
    End Sub

    ' ******************************************************************************
    '
    Private Function GetRequestText() As String
        Dim requests As New ArrayList

        For Each tlLic As LicenseInfo In lbLicense.CheckedItems
            requests.Add(LicenseService.AddManager(tlLic.LastName, tlLic.MiddleName, tlLic.FirstName, tlLic.EfirNumber, True))
        Next

        Return LicenseManager.BuildRequestXml(requests)
    End Function

End Class
End Namespace
