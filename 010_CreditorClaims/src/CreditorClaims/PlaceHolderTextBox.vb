' Text box that shows a gray hint label over itself while it is empty and unfocused. Entering
' hides the hint, and leaving shows it again if no text was typed. Text set while unfocused
' toggles the hint by whether the text is empty.
Namespace CreditorClaims
Public Class PlaceHolderTextBox
    Inherits TextBox

    Private m_sPlaceHolder As String
    Public Property PlaceHolder() As String
        Get
            Return m_sPlaceHolder
        End Get
        Set(value As String)
            m_sPlaceHolder = value
            ' The label already exists here because the constructor creates it before any caller
            ' can set this property.
            PlaceHolderLabel.Text = m_sPlaceHolder
        End Set
    End Property

    Private WithEvents PlaceHolderLabel As Label
    Private Sub ShowPlaceHolder()
        PlaceHolderLabel.Visible = True
    End Sub

    Private Sub HidePlaceHolder()
        PlaceHolderLabel.Visible = False
    End Sub

    Protected Overrides Sub OnEnter(e As System.EventArgs)
        HidePlaceHolder()
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(e As System.EventArgs)
        MyBase.OnLeave(e)
        If String.IsNullOrEmpty(Me.Text) Then
            ShowPlaceHolder()
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(e As System.EventArgs)
        MyBase.OnTextChanged(e)
        ' While focused the hint is already hidden by OnEnter, so typing leaves it alone.
        If Not Me.Focused Then
            If String.IsNullOrEmpty(Me.Text) Then
                ShowPlaceHolder()
            Else
                HidePlaceHolder()
            End If
        End If
    End Sub
    Private Sub JustFakeUnderLabel_Click(sender As Object, e As MouseEventArgs)
        ' Clicks landing on the label move focus into the box, which then hides the hint through
        ' OnEnter.
        Me.Focus()
    End Sub
    Public Sub New()
        MyBase.New()
        ' SetupControl has to run first, since ShowPlaceHolder uses the label it creates.
        Me.SetupControl()
        If String.IsNullOrEmpty(Me.Text) Then
            ShowPlaceHolder()
        End If
    End Sub

    Private Sub SetupControl()
        PlaceHolderLabel = New Label()
        Me.SuspendLayout()

        PlaceHolderLabel.AutoSize = False
        PlaceHolderLabel.Location = New System.Drawing.Point(Me.Padding.Left, Me.Padding.Top)
        PlaceHolderLabel.Name = "PlaceHolderLabel"
        ' Sized to the box's width at construction time, with a fixed height of 23 and an offset
        ' equal to the padding.
        PlaceHolderLabel.Size = New System.Drawing.Size(Me.Width, 23)
        PlaceHolderLabel.ForeColor = Color.Gray
        PlaceHolderLabel.TabIndex = 0
        PlaceHolderLabel.Visible = False
        PlaceHolderLabel.Text = Me.PlaceHolder

        AddHandler PlaceHolderLabel.Click, AddressOf JustFakeUnderLabel_Click

        Me.ResumeLayout(False)

        Me.Controls.Add(PlaceHolderLabel)
    End Sub
End Class
End Namespace
