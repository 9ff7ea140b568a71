' Offers work-mode choices after startup: register a new manager through the add-manager search
' dialog, or choose a database through the admin controller. The constructor loads the managers
' list from LicenseChecker and enables registration only when the database reports that no manager
' was found.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class WorkModeForm
    Shared ReadOnly logger As  _
        log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkModeForm))

    ''' <summary>
    ''' Shared flag set to True by the constructor; nothing here resets it.
    ''' </summary>
    Public Shared IsLoaded As Boolean = False
    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        managers = LicenseChecker.ManagersFromServer
        IsLoaded = True
        ' Not binds after =, so the button stays enabled only when IsNotSetuped returns
        ' ManagerNotFound.
        If Not DB.Instance.IsNotSetuped() = DB.StatusDB.ManagerNotFound Then
            Me.btnRegistration.Enabled = False
        End If
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub
    Dim managers As List(Of GARTARO.ServerLicense.Models.managers)

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Hides this form while the add-manager dialog runs modally, then closes it when that dialog
    ''' returns.
    ''' </summary>
    Private Sub btnContinueSeparateDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegistration.Click
        Visible = False
        Using formr As New ManagerSearchForm2(ManagerSearchForm2.SearchPage.AdditionManager)
            formr.ShowDialog()
        End Using
        Close()

    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        System.Diagnostics.Process.Start("mailto:" + Settings.Instance.SupportEmail)
    End Sub

    Private Sub btnChooseDB_Click(sender As Object, e As EventArgs) Handles btnChooseDB.Click
        ' The AdminForm is created only to reach its Controller, which runs the database choice
        ' with this form passed in.
        Dim x As New AdminForm()
        DirectCast(x.Controller, GALRIRIX.GARTARO.ServiceAdmin.AdminController).DialogChooseDBAfterActivation(Me)
    End Sub
End Class
End Namespace
