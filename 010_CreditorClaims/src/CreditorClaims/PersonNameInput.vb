' Combines three text boxes for last, first and middle name into one input. The properties read
' and write the boxes directly. Validation runs checks through a caller-supplied ValidationContext
' and colours each box either white or the shared bad-value colour. Any edit in the three boxes is
' raised again as FIOChanged. Clearing goes through the same properties, so it raises that event
' too, while the paste link only raises PasteButtonClicked for the owner to fill the fields.
Imports GALRIRIX.GARTARO.Common.Validation

Namespace CreditorClaims
Partial Public Class PersonNameInput
    Public Property PName As String
        Get
            Return Me.txtPName.Text
        End Get
        Set(value As String)
            txtPName.Text = value
        End Set
    End Property
    Public Property PLastName As String
        Get
            Return Me.txtPLastName.Text
        End Get
        Set(value As String)
            txtPLastName.Text = value
        End Set
    End Property
    Public Property PMiddleName As String
        Get
            Return Me.txtPMiddleName.Text
        End Get
        Set(value As String)
            txtPMiddleName.Text = value
        End Set
    End Property

    Public Event DeleteButtonClicked As EventHandler
    Public Event PasteButtonClicked As EventHandler
    Public Event FIOChanged As EventHandler

    Public Sub New()
        InitializeComponent()
        ' Sends a screen view named by this control's Text each time an instance is built.
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' All three boxes empty counts as valid, so the name as a whole is optional, but once any part
    ''' is typed the last name becomes required. Example: if only a middle name is typed, last and
    ''' first name become required and the middle name is checked for letters only.
    ''' </summary>
    Public Sub ValidateFields(context As GALRIRIX.GARTARO.Common.Validation.ValidationContext)
        If String.IsNullOrEmpty(Me.PLastName) AndAlso String.IsNullOrEmpty(Me.PName) _
            AndAlso String.IsNullOrEmpty(Me.PMiddleName) Then
            context.MarkValid(Me.txtPLastName)
            context.MarkValid(Me.txtPName)
            context.MarkValid(Me.txtPMiddleName)
            ValidationBackColor(True, Me.txtPLastName)
            ValidationBackColor(True, Me.txtPName)
            ValidationBackColor(True, Me.txtPMiddleName)
            Return
        End If
        ' Each colouring call replaces the last, so both checks are run and combined before a box
        ' is coloured.
        ValidationBackColor(context.ValidateRequired(Me.txtPLastName, Me.PLastName) And
                            context.ValidateStringOnly(Me.txtPLastName), Me.txtPLastName)

        ' If only a last name is given, first and middle name stay white without any check.
        If Not String.IsNullOrEmpty(Me.PMiddleName) OrElse Not String.IsNullOrEmpty(Me.PName) Then
            ValidationBackColor(context.ValidateRequired(Me.txtPName, Me.PName) And
                                context.ValidateStringOnly(Me.txtPName), Me.txtPName)
        Else
            ValidationBackColor(True, Me.txtPName)
            ValidationBackColor(True, Me.txtPMiddleName)
        End If

        ' The middle name is never required and is only checked for letters when present.
        If Not String.IsNullOrEmpty(Me.PMiddleName) Then
            ValidationBackColor(context.ValidateStringOnly(Me.txtPMiddleName), Me.txtPMiddleName)
        End If
    End Sub
    Private Sub ValidationBackColor(isValid As Boolean, textBox As PlaceHolderTextBox)
        Dim badColor As Color = ValidationContext.GetBadValueColor()
        Dim goodColor As Color = Color.White
        textBox.BackColor = IIf(isValid, goodColor, badColor)
    End Sub

    Private Sub FIOChanged_Handler(sender As Object, e As EventArgs) Handles txtPLastName.TextChanged,
        txtPName.TextChanged, txtPMiddleName.TextChanged
        If FIOChangedEvent IsNot Nothing Then
            RaiseEvent FIOChanged(Me, e)
        End If
    End Sub

    Private Sub DisableTextBox(textBox As PlaceHolderTextBox)
        textBox.Enabled = False
    End Sub

    ''' <summary>
    ''' Each property setter changes a box's text, so clearing can raise FIOChanged up to three
    ''' times.
    ''' </summary>
    Private Sub lnkDeleteFIO_Click(sender As Object, e As EventArgs) Handles lnkDeleteFIO.Click
        Me.PLastName = String.Empty
        Me.PName = String.Empty
        Me.PMiddleName = String.Empty
    End Sub

    Private Sub lnkPastePreviousFIO_Click(sender As Object, e As EventArgs) Handles lnkPastePreviousFIO.Click
        If PasteButtonClickedEvent IsNot Nothing Then
            RaiseEvent PasteButtonClicked(Me, EventArgs.Empty)
        End If
    End Sub
End Class
End Namespace
