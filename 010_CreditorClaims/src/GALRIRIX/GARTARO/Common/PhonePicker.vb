' Lays out a fixed two-row contact editor. The first row holds the phone code, the number and the
' fax; the second holds the mobile phone and the hidden e-mail pair. Each public property reads
' and writes its text box directly, with no checks or formatting. The e-mail value can be set and
' read while its field is hidden.
Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' A contact's telephone (city code and number), fax, mobile phone and e-mail; the e-mail field
''' (Label16, txtEmail) shows only when the form makes it visible.
''' </summary>
Public Class PhonePicker
    Inherits UserControl

    ''' <summary>
    ''' Positions are fixed. Row one is at y 3 and row two at y 30, and both start at x 75, after
    ''' the caption labels.
    ''' </summary>
    Friend WithEvents txtPhoneCode As New TextBox With {.Location = New Point(75, 3), .Width = 50}
    Friend WithEvents txtPhone As New TextBox With {.Location = New Point(130, 3), .Width = 120}
    Friend WithEvents txtFax As New TextBox With {.Location = New Point(330, 3), .Width = 150}
    Friend WithEvents txtCellPhone As New TextBox With {.Location = New Point(75, 30), .Width = 175}
    ''' <summary>
    ''' The label and box start hidden, and the form sets Visible to show them.
    ''' </summary>
    Friend WithEvents Label16 As New Label With {.Text = "E-mail:", .Location = New Point(265, 33), .AutoSize = True, .Visible = False}
    Friend WithEvents txtEmail As New TextBox With {.Location = New Point(330, 30), .Width = 150, .Visible = False}

    ''' <summary>
    ''' The caption labels are made inline and kept nowhere, so only the input fields are reachable
    ''' by name.
    ''' </summary>
    Public Sub New()
        Size = New Size(500, 76)
        Controls.AddRange({New Label With {.Text = "Телефон:", .Location = New Point(0, 6), .AutoSize = True}, txtPhoneCode, txtPhone,
                           New Label With {.Text = "Факс:", .Location = New Point(265, 6), .AutoSize = True}, txtFax,
                           New Label With {.Text = "Мобильный:", .Location = New Point(0, 33), .AutoSize = True}, txtCellPhone, Label16, txtEmail})
    End Sub

    ''' <summary>
    ''' Empty text reads as "", never Nothing.
    ''' </summary>
    Public Property PhoneCode As String
        Get
            Return txtPhoneCode.Text
        End Get
        Set(ByVal value As String)
            txtPhoneCode.Text = value
        End Set
    End Property

    Public Property Phone As String
        Get
            Return txtPhone.Text
        End Get
        Set(ByVal value As String)
            txtPhone.Text = value
        End Set
    End Property

    Public Property Fax As String
        Get
            Return txtFax.Text
        End Get
        Set(ByVal value As String)
            txtFax.Text = value
        End Set
    End Property

    Public Property CellPhone As String
        Get
            Return txtCellPhone.Text
        End Get
        Set(ByVal value As String)
            txtCellPhone.Text = value
        End Set
    End Property

    ''' <summary>
    ''' This works whether or not the field is visible.
    ''' </summary>
    Public Property Email As String
        Get
            Return txtEmail.Text
        End Get
        Set(ByVal value As String)
            txtEmail.Text = value
        End Set
    End Property
End Class
End Namespace
