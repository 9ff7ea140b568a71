' Shows which columns a worker list import needs and records whether the user confirmed. The
' constructor picks one of two column lists by fromOneC. Load copies that text into the label. The
' OK handler sets _okClicked for the caller to read after the form closes.
Namespace CreditorClaims
Public Class ImportMessageForm


    Public Sub New(Optional fromOneC As Boolean = False)

        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        If fromOneC Then
            ' This list has seventeen columns, in the same order DebtorImportRow reads them.
            _message = "Для импорта списка работников из 1C в таблице должны быть колонки:" & vbCrLf & vbCrLf &
        "1) Фамилия (обязательное поле);" & vbCrLf &
        "2) Имя (обязательное поле);" & vbCrLf &
        "3) Отчество;" & vbCrLf &
        "4) Вид документа;" & vbCrLf &
        "5) Дата выдачи документа;" & vbCrLf &
        "6) Кем выдан документ;" & vbCrLf &
        "7) Код подразделения;" & vbCrLf &
        "8) Номер документа;" & vbCrLf &
        "9) Серия документа;" & vbCrLf &
        "10) Должность;" & vbCrLf &
        "11) Адрес по прописке;" & vbCrLf &
        "12) Дата ознакомления с приказом об увольнении;" & vbCrLf &
        "13) Дата приказа об увольнении;" & vbCrLf &
        "14) Телефон;" & vbCrLf &
        "15) ИНН;" & vbCrLf &
        "16) СНИЛС;" & vbCrLf &
        "17) Банковские реквизиты."
        Else
            ' This shorter list has six columns and demands their exact order.
            _message = "Для импорта списка работников в таблице должны быть колонки (именно в таком порядке!):" & vbCrLf & vbCrLf &
       "1) Фамилия (обязательное поле);" & vbCrLf &
        "2) Имя (обязательное поле);" & vbCrLf &
        "3) Отчество;" & vbCrLf &
        "4) Должность;" & vbCrLf &
        "5) Дата ознакомления с приказом об увольнении;" & vbCrLf &
        "6) Дата приказа об увольнении."
        End If

    End Sub
    ''' <summary>
    ''' Stays False unless OK was clicked, so closing the form any other way reads as cancel.
    ''' </summary>
    Public _okClicked As Boolean = False
    Dim _message As String = String.Empty
    Private Sub ImportMessageForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The text is assigned on Load because the constructor builds _message after
        ' InitializeComponent has run.
        lbTextMessage.Text = _message
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _okClicked = True
    End Sub

End Class
End Namespace
