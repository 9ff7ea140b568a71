Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The controller of a section (a content view of the main window): its toolbar, popup, grid and
''' print actions, and the commands every section has (Refresh, Print). It works on the main
''' window's view, so its GARTAROState is the program's state. It extends the main menu's controller:
''' while the section is open it is GARTAROBaseController.Instance, which the forms take for the
''' MainMenuController, and the commands it doesn't handle go on to the main menu's.
''' </summary>
Public Class SectionController
    Inherits MainMenuController

    ''' <summary>The print actions every section may offer.</summary>
    Public NotInheritable Class PrintActionSet
        Public Shared ReadOnly Print As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("Print", "Печать", "print.png") With {.IsVisibleText = True}
        Public Shared ReadOnly PrintList As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("PrintList", "Печать списка", "print.png") With {.IsVisibleText = True}
        Public Shared ReadOnly PrintRegistryCurrentAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("PrintRegistryCurrent", "Печать реестра текущих платежей", "print.png") With {.IsVisibleText = True}
        Public Shared ReadOnly ReportParams As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("ReportParams", "Параметры отчёта", "print.png") With {.IsVisibleText = True}
    End Class

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Property SectionName As String = String.Empty

    ''' <summary>The kind of the current debtor: builder, citizen or other.</summary>
    Protected ReadOnly Property TypeDeptor() As BuilderMode
        Get
            ' The builder flag is tested first, so it takes precedence when the debtor is also
            ' physical.
            If GARTAROState.IsBuilderDeptor Then
                Return BuilderMode.Builder
            End If

            If GARTAROState.IsPhysicalDeptor Then
                Return BuilderMode.Physical
            Else
                Return BuilderMode.Standart
            End If
        End Get
    End Property

    Public ReadOnly Property GARTAROState As GartaroState
        Get
            Return CType(View.State, GartaroState)
        End Get
    End Property

    Public Overridable ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

    Public Overridable ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

    Public Overridable ReadOnly Property GridActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

    Public Overridable ReadOnly Property PrintActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

    ''' <summary>The actions of a section's right-hand toolbar; the sections that have none return Nothing.</summary>
    Public Overridable ReadOnly Property RightToolbarActions As Action()
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>Prints for a print action (the sections that print override it).</summary>
    Protected Overridable Sub DoPrint(ByVal command As String)
        DoPrint()
    End Sub

    ''' <summary>Prints the section (the sections with one print action override this one).</summary>
    Protected Overridable Sub DoPrint()
        GALRIRIX.Common.Alert.Warning(GARTAROState.MainForm, "Печать в разделе " & SectionName & " не предусмотрена.")
    End Sub

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case "Refresh"
                ' A grid's state keeps its rows until cleared, so they are read again after a save.
                If GARTAROState.GridContentView IsNot Nothing Then GARTAROState.GridContentView.ContentViewState.ClearDataSource()
                If GARTAROState.ContentView IsNot Nothing Then GARTAROState.ContentView.RefreshView()
            Case "Print", "PrintList", "ReportParams"
                DoPrint(command)
            Case "ResizeCtrl"
                GARTAROState.ContentView?.ContentViewState?.GridControl?.DoResize()
            Case Else
                ' The navigation panel's filter items: "Filter.<name>", "SecondFilter.<name>".
                Dim filterGroup = command.Split("."c)(0)
                If (filterGroup = "Filter" OrElse filterGroup = "SecondFilter") AndAlso GARTAROState.GridContentView IsNot Nothing Then
                    If GARTAROState.GridContentView.ContentViewState.SelectFilter(command.Substring(filterGroup.Length + 1), filterGroup = "SecondFilter") Then
                        GARTAROState.ContentView.RefreshView()
                    End If
                Else
                    MyBase.DoCommand(command)
                End If
        End Select
    End Sub

End Class
End Namespace
