' Holds a fixed list of registry menu entries for a WPF user control and sends a usage statistic
' when one of the expense entries is clicked. The list is a plain List, so SetRegistryForm
' rebuilds it rather than editing it, and Init or Refresh must reassign the DataContext for
' bindings to pick up the new list. If nothing has set the list yet, MenuItems builds it on first
' read.
Option Explicit On
Option Strict On

Imports System.Windows.Input
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI

Partial Public Class registryMailIn
    Inherits System.Windows.Controls.UserControl

    #Region " Properties "

    Private _menuTitle As String
    Public Property MenuTitle() As String
        Get
            Return _menuTitle
        End Get
        Set(value As String)
            _menuTitle = value
        End Set
    End Property

    Private _menuItems As List(Of UIActionBase)

    Private ReadOnly Property AppState() As GartaroState
        Get
            Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Private ReadOnly Property CurrentSection() As String
        Get
            Return SectionCatalog.GetSectionName(AppState.CurrentSection)
        End Get
    End Property

    ''' <summary>
    ''' Builds the list on first access, so bindings read before Init still get the five entries.
    ''' </summary>
    Public ReadOnly Property MenuItems() As List(Of UIActionBase)
        Get
            If Me._menuItems Is Nothing Then
                SetRegistryForm()
            End If
            Return Me._menuItems
        End Get
    End Property

    #End Region

    #Region " Constructors "
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    #End Region

    #Region " Methods "

    Public Sub Refresh()
        ' Dropping the list makes the MenuItems read below rebuild it through SetRegistryForm,
        ' after which every entry is executed in order.
        Me._menuItems = Nothing
        For Each menu As UIActionBase In MenuItems
            menu.Execute()
        Next
        ' A List raises no change notifications, so the DataContext is cleared and set again to
        ' make bindings re-read MenuItems. This step is skipped when another object is the
        ' DataContext.
        If Me.DataContext Is Me Then
            Me.DataContext = Nothing
            Me.DataContext = Me
        End If
    End Sub

    Public Sub SetRegistryForm()
        ' Always replaces the list with a new one holding five entries. Each UIAction pairs a
        ' display label with the command string tested in OnRegisterMenuMouseDown.
        Me._menuItems = New List(Of UIActionBase)
        Me._menuItems.Add(New UIAction("Входящая корреспонденция", "RegistryMailIn"))
        Me._menuItems.Add(New UIAction("Расход", "RegistryAccountTransactionOutcome"))

        Me._menuItems.Add(New UIAction("Чек с почты", "RegistryAccountTransactionPostOutcome"))
        Me._menuItems.Add(New UIAction("Расход с ЕФРСБ", "RegistryAccountTransactionEfrsbOutcome"))
        Me._menuItems.Add(New UIAction("Расход с Коммерсанта", "RegistryAccountTransactionKommersantOutcome"))
    End Sub

    Public Sub Init()
        SetRegistryForm()
        ' The list is built before the DataContext is set, so the first binding pass finds it
        ' ready.
        Me.DataContext = Me
    End Sub

    Private Sub OnRegisterMenuMouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim uCMenuItem As UCMenuItem = TryCast(sender, UCMenuItem)

        If uCMenuItem IsNot Nothing AndAlso uCMenuItem.DataContext IsNot Nothing Then
            Dim uIAction As UIAction = TryCast(uCMenuItem.DataContext, UIAction)
            If uIAction IsNot Nothing Then
                Select Case uIAction.Command
                    ' The four expense commands all report the same statistic section; the
                    ' RegistryMailIn entry sends nothing here.
                    Case "RegistryAccountTransactionOutcome", "RegistryAccountTransactionPostOutcome", "RegistryAccountTransactionEfrsbOutcome", "RegistryAccountTransactionKommersantOutcome"
                        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Global.Interop.Datamart.DMStatisticSections.form_RegistryAccountTransactionOutcome)
                End Select
            End If
        End If
    End Sub
    #End Region
End Class
End Namespace
