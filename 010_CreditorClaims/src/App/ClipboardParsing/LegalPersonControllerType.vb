' Serves as the controller for the legal-person analytics section. Constructing it publishes the
' object in a shared property that views read back as their controller. Its toolbar offers only
' the new-query and file-store actions defined on the base controller. Each enabled command goes
' to the base handler under a wait cursor, and any exception is shown in an error box.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base

Namespace App.ClipboardParsing
Public Class LegalPersonControllerType
    Inherits CreditorClaims.AnalyticsController

#Region "Конструкторы"

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
        AnalyticsLegalPersonControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Shadows the base factory. The constructor already stores the new object, so this assignment
    ''' repeats it, and the latest instance replaces any earlier one.
    ''' </summary>
    Public Shared Shadows Sub CreateInstance(ByVal view As IView)
        AnalyticsLegalPersonControllerInstance = New LegalPersonControllerType(view)
    End Sub
#End Region

#Region "Панель инструментов"


    Public Overrides ReadOnly Property ToolbarActions As Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {CreditorClaims.AnalyticsController.AnalyticsActions.NewQueryAction, CreditorClaims.AnalyticsController.AnalyticsActions.OpenFileStoreAction}
        End Get
    End Property


#End Region


    Public Shared Property AnalyticsLegalPersonControllerInstance As LegalPersonControllerType = Nothing

    Public Overrides Sub DoCommand(ByVal command As String)
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                End Select

                MyBase.DoCommand(command)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

End Class
End Namespace
