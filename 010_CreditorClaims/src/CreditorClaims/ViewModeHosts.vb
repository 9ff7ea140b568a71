' Pairs section views with their states and forms in two variants, view and edit. Each host builds
' a fresh state on every CurrentState access. The states differ only in the flag handed to
' ContactsSectionState: False for view mode and True for edit mode.
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

    Public Class ViewModeHost
        Inherits ContactsSectionView

        ''' <summary>
        ''' A new ViewModeState is created on each access, so nothing set on one read carries over
        ''' to the next.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New ViewModeState(Me)
            End Get
        End Property

    End Class

    Public Class ViewModeState
        Inherits ContactsSectionState

        Public Sub New(ByVal view As IView)
            MyBase.New(view, False)
        End Sub

    End Class

    Public Class ViewModeForm
        Inherits ContactLogger

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

    End Class

    Public Class EditModeHost
        Inherits ContactsSectionView

        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New EditModeState(Me)
            End Get
        End Property

    End Class

    Public Class EditModeState
        Inherits ContactsSectionState

        Public Sub New(ByVal view As IView)
            MyBase.New(view, True)
        End Sub

    End Class

    Public Class EditModeForm
        Inherits ContactLogger

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

    End Class

End Namespace
