' Shows a dialog where the user picks one addressee from a list. Before showing it, the caller
' fills it through AddAddressee: each key goes into the list box, and each key-to-value pair goes
' into a Hashtable. On load the first entry is selected. OK then stores the chosen key and its
' value and closes the form. Recipient pairs an id with a name, and NameComparer orders recipients
' by name.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Friend NotInheritable Class Recipient
    Friend Id As Long
    Friend Name As String

    Sub New(ByVal recipientId As Long, ByVal recipientName As String)
        Me.Id = recipientId
        Me.Name = recipientName
    End Sub
    ''' <summary>
    ''' Returning Name makes list controls display a recipient by its name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function


#Region "Внутренний класс сравнения"
    Public NotInheritable Class NameComparer
        Inherits System.Object
        Implements System.Collections.IComparer

        Public Function Compare(ByVal X As Object, ByVal Y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Both arguments must be Recipient, or the cast throws; order follows culture-aware
            ' String.CompareTo.
            Return CType(X, Recipient).Name.CompareTo(CType(Y, Recipient).Name)
        End Function
    End Class
#End Region
End Class
Public Class AddresseeForm

    Public Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' The second constructor sets Text only after this runs, so analytics records the designer
        ' title, not the document title.
        Call GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
        'Добавьте все инициализирующие действия после вызова InitializeComponent()
    End Sub
    Public Sub New(ByVal documentName As String, ByVal createdDate As DateTime)
        Call Me.New()
        Me.Text = "Документ «" + documentName + "» (дата создания: " + createdDate.ToString + ")"
    End Sub

    Public SelectedKey As String
    Public SelectedValue As String
    Public _addressees As New System.Collections.Hashtable

    Public Overloads Sub AddAddressee(ByVal key As String, ByVal value As String)
        ' Duplicate keys are ignored, keeping the first value and the list box free of repeats.
        If Not (_addressees.ContainsKey(key)) Then

            lbAddressee.Items.Add(key)
            _addressees.Add(key, value)

        End If
    End Sub

    Public Sub OnLoadSelectFirst(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If lbAddressee.Items.Count > 0 Then lbAddressee.SelectedIndex = 0
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If lbAddressee.SelectedIndex = -1 Then
            Alert.Warning(Me, "Выберите одно из значений.")
        Else
            ' Items come only from AddAddressee, so the selected item is always a key in the
            ' table; both fields stay Nothing unless OK succeeds.
            SelectedKey = lbAddressee.SelectedItem
            SelectedValue = _addressees.Item(SelectedKey)
            Me.Close()
        End If
    End Sub
End Class
End Namespace
