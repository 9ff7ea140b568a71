' A WPF user control whose button opens a modal data exchange dialog for the procedure currently
' selected in the shared application state.
Option Explicit On
Option Strict On

Imports System.Windows
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
Partial Public Class updateDataFromBankroTech
    Inherits System.Windows.Controls.UserControl

    #Region " Properties "

    Private ReadOnly Property AppState() As GartaroState
        Get
            ' CType throws if the shared controller instance is not a MainMenuController.
            Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    #End Region
    Public Sub New()
        InitializeComponent()
    End Sub
    
    Public Sub btnUpdateDataFromBankroTech_Click(sender As Object, e As RoutedEventArgs)
        ' With no procedure selected there is nothing to exchange, so the dialog is not opened.
        If AppState.ManProcId.Equals(Guid.Empty) Then Return
        Dim f As New DataExchangeForm(AppState.ManProcId)
        ' ShowDialog blocks this handler until the dialog closes, with the main form as owner.
        f.ShowDialog(AppState.MainForm)
    End Sub
End Class
End Namespace
