' Code-behind for a WPF dialog that lets the user pick a claim queue and reports the choice
' through its Close and RegisterClaim events. Radio buttons and hyperlinks carry tags. SelectQueue
' uses a radio button's tag to bold the matching TextBlock and to set the queue code. Enter, the
' register button or a hyperlink raise RegisterClaim with the current code. Escape or the close
' button raise Close. The flag given to the constructor picks the tooltip texts and whether the
' fifth queue is shown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Namespace GALRIRIX.GARTARO.UI
Public Class FormSelectCurClaimQueueUI
    Public Delegate Sub RegisterClaimHandler(queue As Byte)

    Public Event Close()
    Public Event RegisterClaim As RegisterClaimHandler

    ''' <summary>
    ''' RegisterClaim sends this default of 3 if no queue was picked, because SetQueue only ever
    ''' writes 11 to 15.
    ''' </summary>
    Private SelectedQueue As Byte = 3
    Private SelectedPart As Byte = 2
    Private IsPhysical As Boolean
    ''' <summary>
    ''' Remembered so that the next selection can set its TextBlock back to normal weight.
    ''' </summary>
    Private LastSelectedRadioButton As RadioButton = Nothing

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Both branches start with the fifth radio button as the current mark, even when it is
    ''' collapsed.
    ''' </summary>
    Public Sub New(physical As Boolean)
        Me.New()
        IsPhysical = physical
        If (IsPhysical) THEN
            Me.SetVisibleFifthQ(Visibility.Collapsed)
            Me.LastSelectedRadioButton = RbFifthQueue
            LinkFirstQueue.ToolTip = "Алименты; судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
			LinkSecondQueue.ToolTip = "Заработная плата"
			LinkThirdQueue.ToolTip = "Плата за жилое помещение и коммунальные услуги"
            LinkFourthQueue.ToolTip = "Иные платежи"
        Else
            Me.SetVisibleFifthQ(Visibility.Visible)
            Me.LastSelectedRadioButton = RbFifthQueue
			LinkFirstQueue.ToolTip = "Судебные расходы; вознаграждение АУ; иные обязательные расходы на процедуру"
            LinkSecondQueue.ToolTip = "Заработная плата"
			LinkThirdQueue.ToolTip = "Оплата деятельности лиц, привлеченных АУ"
			LinkFourthQueue.ToolTip = "Эксплуатационные платежи"
            LinkFifthQueue.ToolTip = "Иные платежи"
        End If
        ' Bolds the TextBlock tagged like the fifth radio button, but the queue code stays 3 until
        ' SetQueue runs.
        SetBoldOrNormalWeight(LastSelectedRadioButton.Tag.ToString, FontWeights.Bold)
    End Sub

    Private Sub MeKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        ' Enter registers with whatever code is current.
        If e.Key = Key.Return Then
            OnRegisterClaim()
        End If
    End Sub

    Private Sub Close_Click(sender As Object, e As RoutedEventArgs)
        OnClose()
    End Sub
    Private Sub RegisterClaim_Click(sender As Object, e As RoutedEventArgs)
        OnRegisterClaim()
    End Sub

    Private Sub SelectQueue(sender As Object, e As RoutedEventArgs)
        If Not IsNothing(Me.LastSelectedRadioButton) Then
            Me.SetBoldOrNormalWeight(Me.LastSelectedRadioButton.Tag.ToString, FontWeights.Normal)
        End If
        Dim radioButton = DirectCast(sender, RadioButton)
        Me.SetBoldOrNormalWeight(radioButton.Tag.ToString, FontWeights.Bold)
        Me.SetQueue(radioButton.Tag.ToString)
        Me.LastSelectedRadioButton = radioButton
    End Sub
    ''' <summary>
    ''' A hyperlink sets the queue and registers in one step, without moving the bold mark or
    ''' LastSelectedRadioButton.
    ''' </summary>
    Private Sub RegisterCurrentClaim(sender As Object, e As RoutedEventArgs)
        SetQueue(DirectCast(sender, Documents.Hyperlink).Tag.ToString())
        OnRegisterClaim()
    End Sub
    Private Sub OnClose()
        RaiseEvent Close()
    End Sub
    Private Sub OnRegisterClaim()
        RaiseEvent RegisterClaim(SelectedQueue)
    End Sub
    Private Sub SetVisibleFifthQ(value As Visibility)
        Me.RbFifthQueue.Visibility = value
        Me.LinkFifthQueue.Visibility = value
    End Sub
    ''' <summary>
    ''' The checks are independent substring tests, so a tag containing "Third" yields 13, and a tag
    ''' that matches none leaves the previous code.
    ''' </summary>
    Private Sub SetQueue(queueTag As String)
        If queueTag.Contains("First") Then
            SelectedQueue = 11
        End If
        If queueTag.Contains("Second") Then
            SelectedQueue = 12
        End If
        If queueTag.Contains("Third") Then
            SelectedQueue = 13
        End If
        If queueTag.Contains("Fourth") Then
            SelectedQueue = 14
        End If
        If queueTag.Contains("Fifth") Then
            SelectedQueue = 15
        End If
    End Sub

    Private Sub SetBoldOrNormalWeight(queueTag As String, weight As FontWeight)
        ' Takes the first TextBlock in GridSelectQueue whose tag text equals the given tag; if
        ' there is none, nothing changes.
        Dim textBlock As TextBlock = GridSelectQueue.Children.OfType(Of TextBlock)().Where(Function(block) block.Tag.ToString() = queueTag).FirstOrDefault()
        If Not IsNothing(textBlock) Then
            textBlock.FontWeight = weight
        End If
    End Sub

End Class
End Namespace
