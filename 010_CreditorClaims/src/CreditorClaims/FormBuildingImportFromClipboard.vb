' Shows a form that collects a claim reason, prefilled with a caller-supplied default, and an
' import choice. The OK handler copies both into public fields for the caller to read afterward. A
' reset button is shown only while the text differs from the default.
Imports System.Windows.Forms
Imports GARTARO.Domain
Imports GARTARO.Common
Imports GARTARO.Model
Imports GARTARO.Common.Clipboard
Imports GARTARO.FM.Builders
Namespace CreditorClaims
Public Class FormBuildingImportFromClipboard : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' defaultReason is the default wording, shown on Load.
    ''' </summary>
    Public Sub New(defaultReason As String)
        MyBase.New()
        InitializeComponent()
        Me.claimReasonDefault = defaultReason
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Assigning a different text raises TextChanged, which hides the reset button because the
        ' text now equals the default.
        txtClaimReason.Text = claimReasonDefault
    End Sub
    Private ReadOnly claimReasonDefault As String

    Private Sub txtClaimReason_TextChanged(sender As Object, e As EventArgs) Handles txtClaimReason.TextChanged
        If txtClaimReason.Text = claimReasonDefault Then
            btnSetDefaultClaimReason.Visible = False
        Else
            btnSetDefaultClaimReason.Visible = True
        End If
    End Sub
    Private Sub btnSetDefaultClaimReason_Click(sender As Object, e As EventArgs) Handles btnSetDefaultClaimReason.Click
        txtClaimReason.Text = claimReasonDefault
    End Sub

    ''' <summary>
    ''' The fields are written only here, so closing the form any other way leaves them at True and
    ''' Nothing.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        IsResidentialImport = rbImportLive.Checked
        SelectedClaimReason = Me.txtClaimReason.Text
    End Sub

    Public IsResidentialImport As Boolean = True
    Public SelectedClaimReason As String

End Class
End Namespace
