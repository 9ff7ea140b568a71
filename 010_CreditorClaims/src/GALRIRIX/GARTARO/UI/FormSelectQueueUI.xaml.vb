' Lets the user pick a claim queue and part, either with radio buttons that bold a matching text
' block or with hyperlinks that register at once, and reports the result through events. Each
' button or link tag carries a UI queue (First to Fourth) and a part in its last character.
' SetQueueAndPart combines that tag with the combo box's queue type and builder mode into
' SelectedQueue and SelectedPart, which RegisterClaim sends. Under the prior liquidation quota
' type, some queues raise UnableRegisterLiquidationQuotaClaim instead.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

Namespace GALRIRIX.GARTARO.UI
Partial Public Class FormSelectQueueUI

    ''' <summary>
    ''' The member order must match the combo box item order, because SelectedQueueType converts the
    ''' selected index straight into this enum.
    ''' </summary>
    Private Enum QueueTypes
        RegisterClaims
        OutOfRegister
        PriorLiquidationQuota
    End Enum

    Public Delegate Sub RegisterClaimHandler(ByVal claimType As Byte, ByVal claimPart As Byte)

    Public Event Close()
    Public Event RegisterClaim As RegisterClaimHandler
    Public Event UnableRegisterLiquidationQuotaClaim As Action

    ''' <summary>
    ''' These defaults equal what SetQueueAndPart gives under RegisterClaims for the starting part-2
    ''' button of the third queue, or of the fourth queue in builder mode. They are sent if
    ''' registration happens before any selection.
    ''' </summary>
    Private SelectedQueue As Byte = 3
    Private SelectedPart As Byte = 2
    Private IsBuilder As Boolean
    ''' <summary>
    ''' Holds the highlighted button so that its text block can be set back to normal weight, and so
    ''' its tag can be mapped again when the queue type changes.
    ''' </summary>
    Private LastSelectedRadioButton As RadioButton = Nothing

    Private ReadOnly Property SelectedQueueType() As QueueTypes
        Get
            ' An index of -1 (nothing selected) throws, so every mapping and check needs a queue
            ' type to be selected.
            If cmbQueueType.SelectedIndex >= 0 AndAlso cmbQueueType.SelectedIndex <= 2 Then
                Return cmbQueueType.SelectedIndex
            Else
                Throw New ArgumentException("Неверный тип очереди")
            End If
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        DataContext = Me
    End Sub

    Public Sub New(ByVal builderMode As Boolean)
        ' Runs InitializeComponent first, so the named controls exist before they are hidden or
        ' bolded.
        Me.New()
        IsBuilder = builderMode
        If IsBuilder Then
            SetVisibleFourthQ(Visibility.Visible)
            LastSelectedRadioButton = RbFourthQPart2
        Else
            SetVisibleFourthQ(Visibility.Collapsed)
            LastSelectedRadioButton = RbThirdQPart2
        End If
        ' Only the text block whose tag matches is bolded here; the button's IsChecked is not set.
        SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString(), FontWeights.Bold)
    End Sub

    Private Sub MeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        ' Enter reuses the button handler only while the button is enabled, so the keyboard goes
        ' through the same quota check as a click.
        If e.Key = Key.Enter AndAlso BtnRegister.IsEnabled Then
            RegisterClaim_OnBtnClick(BtnRegister, e)
        End If
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        OnClose()
    End Sub

    Private Sub RegisterClaim_OnBtnClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' With no remembered button, the check is skipped and the current field values are sent.
        If LastSelectedRadioButton IsNot Nothing Then
            Dim tag As String = CType(LastSelectedRadioButton.Tag, String)
            If (Not CheckRegisterClaimIsEnabledByTag(tag)) Then
                RaiseUnableRegisterLiquidationQuotaClaim()
                Return
            End If
        End If
        OnRegisterClaim()
    End Sub

    Private Sub SelectQueue(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The old block is made normal before the new one is bolded, so clicking the same button
        ' again still leaves it bold.
        If Not IsNothing(LastSelectedRadioButton) Then
            SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString(), FontWeights.Normal)
        End If
        Dim selectedButton As RadioButton = CType(sender, RadioButton)
        SetBoldOrNormalWeight(selectedButton.Tag.ToString(), FontWeights.Bold)
        SetQueueAndPart(selectedButton.Tag.ToString())
        LastSelectedRadioButton = selectedButton
        LastSelectedRadioButton.IsChecked = True
    End Sub

    Private Sub RegisterClaim_OnLinkClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' A link overwrites SelectedQueue and SelectedPart without moving the radio selection. A
        ' later Register click sends the link's values until another selection or type change.
        Dim tag As String = CType(sender, Hyperlink).Tag.ToString()
        If (Not CheckRegisterClaimIsEnabledByTag(tag)) Then
            RaiseUnableRegisterLiquidationQuotaClaim()
            Return
        End If
        SetQueueAndPart(tag)
        OnRegisterClaim()
    End Sub

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnRegisterClaim()
        RaiseEvent RegisterClaim(SelectedQueue, SelectedPart)
    End Sub

    Private Sub RaiseUnableRegisterLiquidationQuotaClaim()
        If UnableRegisterLiquidationQuotaClaimEvent Is Nothing Then Return
        RaiseEvent UnableRegisterLiquidationQuotaClaim()
    End Sub

    Private Sub SetVisibleFourthQ(ByVal visible As Visibility)
        LblFourthQueue.Visibility = visible
        LblFouthQMain.Visibility = visible
        RbFourthQPart1.Visibility = visible
        RbFourthQPart2.Visibility = visible
        RbFourthQPercent.Visibility = visible
        RbFourthQPenalties.Visibility = visible
        LinkFourthQPart1.Visibility = visible
        LinkFourthQPart2.Visibility = visible
        LinkFourthQPercent.Visibility = visible
        LinkFourthQPenalties.Visibility = visible
    End Sub

    ''' <summary>
    ''' Example: under OutOfRegister, a tag containing "Second" and ending in "3" gives queue 42 and
    ''' part 3.
    ''' </summary>
    Private Sub SetQueueAndPart(ByVal tag As String)
        SelectedPart = GetPartByTag(tag)
        Dim uiQueue As Integer = GetUIQueueByTag(tag)
        Select Case SelectedQueueType
            Case QueueTypes.RegisterClaims
                ' In builder mode the third UI queue maps to 10 and the fourth to 3. For example,
                ' "Fourth…2" gives queue 3 and part 2.
                If uiQueue = 3 Then
                    SelectedQueue = IIf(IsBuilder, 10, 3)
                Else
                    If uiQueue = 4 AndAlso IsBuilder Then
                        SelectedQueue = 3
                    Else
                        SelectedQueue = uiQueue
                    End If
                End If

            Case QueueTypes.OutOfRegister
                SelectedQueue = 40 + uiQueue

            Case QueueTypes.PriorLiquidationQuota
                ' The queue is fixed at 50 whatever the tag says, but the part still comes from
                ' the tag.
                SelectedQueue = 50

        End Select
    End Sub

    Private Function GetUIQueueByTag(ByVal tag As String) As Integer
        ' The first matching word wins, and a tag with none of the four words throws.
        If tag.Contains("First") Then
            Return 1
        ElseIf tag.Contains("Second") Then
            Return 2
        ElseIf tag.Contains("Third") Then
            Return 3
        ElseIf tag.Contains("Fourth") Then
            Return 4
        Else
            Throw New ArgumentException("Неверный тег")
        End If
    End Function

    Private Function GetPartByTag(ByVal tag As String) As Integer
        ' Any last character other than 2, 3 or 4, including "1", gives part 1. An empty tag
        ' throws from Last.
        Select Case tag.Last
            Case "2"c : Return 2
            Case "3"c : Return 3
            Case "4"c : Return 4
            Case Else : Return 1
        End Select
    End Function

    Private Function CheckRegisterClaimIsEnabledByTag(ByVal tag As String) As Boolean
        ' Only the prior liquidation quota type blocks anything: queues 1 and 2 always, and queue
        ' 3 only in builder mode.
        If SelectedQueueType = QueueTypes.PriorLiquidationQuota Then
            Dim uiQueue As Integer = GetUIQueueByTag(tag)
            If uiQueue = 1 OrElse uiQueue = 2 OrElse (IsBuilder AndAlso uiQueue = 3) Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub SetBoldOrNormalWeight(ByVal tag As String, ByVal weight As FontWeight)
        ' Takes the first TextBlock child of the grid whose tag text equals the given tag. If
        ' there is no match, nothing changes.
        Dim textBlockByTag As TextBlock = GridSelectQueue.Children _
            .OfType(Of TextBlock) _
            .Where(Function(block) block.Tag.ToString() = tag) _
            .FirstOrDefault()

        If Not IsNothing(textBlockByTag) Then
            textBlockByTag.FontWeight = weight
        End If
    End Sub

    Private Sub cmbQueueType_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cmbQueueType.SelectionChanged
        ' Maps the highlighted button again so the sent fields follow the newly chosen queue type.
        If LastSelectedRadioButton IsNot Nothing Then
            SetQueueAndPart(LastSelectedRadioButton.Tag.ToString())
        End If
    End Sub

    Private Sub SelectQueueControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles SelectQueueControl.Loaded
        If LastSelectedRadioButton IsNot Nothing Then
            ' Focuses the starting button so that key presses bubble to the control's KeyDown
            ' handler.
            LastSelectedRadioButton.Focus()
        End If
    End Sub

End Class
End Namespace
