' A modal dialog where the user picks a claim type in a combo box and then clicks one of ten link
' labels. The click turns the link and the current type into a queue number and a part number,
' stores both, and closes the form with OK. The constructor flag decides whether the fourth link
' group is usable at all, and each change of type enables or disables links and relabels the third
' group. Callers read GetSelectedQueue and GetSelectedPart after OK; both stay 0 if no link was
' clicked.
Namespace CreditorClaims
Public Class ClaimRegistrationForm
    Public Enum ClaimType As Integer
        Regular = 0
        OutOfRegister = 1
        PriorLiquidationQuota = 2
    End Enum

    Private Const ThirdQueueText As String = "Третья очередь"
    Private Const PriorLiquidationQuotaText As String = "Перед ликвидационной квотой"

    Private ReadOnly Property IsBuilderDebtor As Boolean
        Get
            Return _isBuilderDebtor
        End Get
    End Property

    ''' <summary>
    ''' Built on first access and then cached in _claimTypes. The keys are the enum values the combo
    ''' box returns as SelectedValue, and the strings are the texts shown to the user.
    ''' </summary>
    Private ReadOnly Property ClaimTypes As Dictionary(Of ClaimType, String)
        Get
            If _claimTypes Is Nothing Then
                _claimTypes = New Dictionary(Of ClaimType, String) From {
                    {ClaimType.Regular, "В реестр требований кредиторов"},
                    {ClaimType.OutOfRegister, "За реестр"},
                    {ClaimType.PriorLiquidationQuota, PriorLiquidationQuotaText}
                }
            End If
            Return _claimTypes
        End Get
    End Property

    Private _isBuilderDebtor As Boolean
    Private _claimTypes As Dictionary(Of ClaimType, String)

    ''' <summary>
    ''' Stays 0 until CommonLinkLabel_LinkClicked stores the result of GetQueue.
    ''' </summary>
    Private _selectedQueue As Byte
    Public ReadOnly Property GetSelectedQueue As Byte
        Get
            Return _selectedQueue
        End Get
    End Property

    Private _selectedPart As Byte
    Public ReadOnly Property GetSelectedPart As Byte
        Get
            Return _selectedPart
        End Get
    End Property

    Public ReadOnly Property GetSelectedClaimType As ClaimType
        Get
            Return CType(cmbClaimType.SelectedValue, ClaimType)
        End Get
    End Property

    ''' <summary>
    ''' Private, so the form can only be created through the overload that sets the debtor flag.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(builderDebtor As Boolean)
        Me.New()

        Me._isBuilderDebtor = builderDebtor

        ' Runs after Me.New, so the designer controls already exist when the fourth group is
        ' hidden.
        If Not IsBuilderDebtor Then
            DisableProjectGroup()
        End If
    End Sub

    ''' <summary>
    ''' The third-group links are never disabled here, so they stay clickable for every claim type,
    ''' and only their heading text changes.
    ''' </summary>
    Private Sub SetQueueLinksState()
        linkQ1P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        linkQ2P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        lblQueue3.Text = If(GetSelectedClaimType = ClaimType.PriorLiquidationQuota, PriorLiquidationQuotaText, ThirdQueueText)

        ' Guarded because, when the flag is false, the fourth group was hidden and disabled in the
        ' constructor, and setting Enabled here would switch those links back on.
        If IsBuilderDebtor Then
            linkQ4P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P2.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P3.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P4.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        End If
    End Sub

    Private Sub DisableProjectGroup()
        lblQueue4.Visible = False
        lblQueue4.Enabled = False
        linkQ4P1.Visible = False
        linkQ4P1.Enabled = False

        linkQ4P2.Visible = False
        linkQ4P2.Enabled = False

        linkQ4P3.Visible = False
        linkQ4P3.Enabled = False

        linkQ4P4.Visible = False
        linkQ4P4.Enabled = False
    End Sub

    ''' <summary>
    ''' For example, Regular with linkQ3P2 gives 10 when the flag is true and 3 when it is false,
    ''' OutOfRegister with linkQ4P1 gives 44, and PriorLiquidationQuota gives 50 for any link.
    ''' </summary>
    Private Function GetQueue(sender As LinkLabel) As Byte
        Dim queue As Byte

        If GetSelectedClaimType = ClaimType.PriorLiquidationQuota Then
            queue = 50
        Else
            Select Case True
                Case sender Is linkQ1P1
                    queue = If(GetSelectedClaimType = ClaimType.Regular, 1, 41)

                Case sender Is linkQ2P1
                    queue = If(GetSelectedClaimType = ClaimType.Regular, 2, 42)

                Case sender Is linkQ3P1 OrElse sender Is linkQ3P2 OrElse sender Is linkQ3P3 OrElse sender Is linkQ3P4
                    If GetSelectedClaimType = ClaimType.Regular Then
                        queue = If(IsBuilderDebtor, 10, 3)
                    Else
                        queue = 43
                    End If

                Case sender Is linkQ4P1 OrElse sender Is linkQ4P2 OrElse sender Is linkQ4P3 OrElse sender Is linkQ4P4
                    queue = If(GetSelectedClaimType = ClaimType.Regular, 3, 44)

                ' Any sender other than the ten listed links gets queue 0.
                Case Else
                    queue = 0
            End Select
        End If

        Return queue
    End Function

    ''' <summary>
    ''' The part depends only on the link, not on the claim type. linkQ1P1 and linkQ2P1 fall to Case
    ''' Else and get part 1.
    ''' </summary>
    Private Function GetPart(sender As LinkLabel) As Byte
        Select Case True
            Case sender Is linkQ3P1 OrElse sender Is linkQ4P1
                Return 1

            Case sender Is linkQ3P2 OrElse sender Is linkQ4P2
                Return 2

            Case sender Is linkQ3P3 OrElse sender Is linkQ4P3
                Return 3

            Case sender Is linkQ3P4 OrElse sender Is linkQ4P4
                Return 4

            Case Else
                Return 1
        End Select
    End Function

    Private Sub ClaimRegistrationForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        cmbClaimType.DataSource = New BindingSource(ClaimTypes, Nothing)
        ' Selects Regular at start-up, so the link states match it before the user changes
        ' anything.
        cmbClaimType.SelectedValue = ClaimType.Regular
    End Sub

    Private Sub cmbClaimType_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbClaimType.SelectedValueChanged
        SetQueueLinksState()
    End Sub

    Private Sub CommonLinkLabel_LinkClicked(sender As LinkLabel, e As LinkLabelLinkClickedEventArgs) Handles linkQ4P4.LinkClicked, linkQ4P3.LinkClicked, linkQ4P2.LinkClicked, linkQ4P1.LinkClicked, linkQ3P4.LinkClicked, linkQ3P3.LinkClicked, linkQ3P2.LinkClicked, linkQ3P1.LinkClicked, linkQ2P1.LinkClicked, linkQ1P1.LinkClicked
        ' Both values are stored before DialogResult is set, because setting DialogResult on a
        ' modal form closes it and the caller then reads them.
        _selectedQueue = GetQueue(sender)
        _selectedPart = GetPart(sender)

        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
