' Drives the card index browser page. Each construction stores the new object in a shared
' property. It returns Nothing for the right-hand toolbar and an empty print list, and it keeps
' the base controller's command handling unchanged.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Namespace CardIndex
Public Class CardIndexController
    Inherits CreditorClaims.AnalyticsController

#Region "Конструкторы"

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
        AnalyticsCardIndexControllerInstance = Me
    End Sub

#End Region

#Region "Панель инструментов"

    Public Overrides ReadOnly Property RightToolbarActions As Action()
        Get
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

    Public Shared Property AnalyticsCardIndexControllerInstance As CardIndexController = Nothing

End Class
End Namespace
