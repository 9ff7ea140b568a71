' Drives the bankruptcy profile browser page. It registers itself in a shared property on
' construction, offers no right-hand toolbar and no print actions, and passes every enabled
' command to the base controller under a wait cursor, showing any exception in an error box.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Namespace Bankruptcy
Public Class ProfileController
    Inherits CreditorClaims.AnalyticsController

#Region "Конструкторы"

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
        AnalyticsProfileControllerInstance = Me
    End Sub

#End Region

#Region "Панель инструментов"

    Public Overrides ReadOnly Property RightToolbarActions As Action()
        Get
            ' Nothing here, unlike the empty array that PrintActions returns below.
            Return Nothing
        End Get
    End Property

    ''' <summary>A browser page prints no list.</summary>
    Public Overrides ReadOnly Property PrintActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

#End Region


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
                ' Restored in Finally so the cursor resets even when the base handler throws.
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Shared Property AnalyticsProfileControllerInstance As ProfileController = Nothing

End Class
End Namespace
