' Shows one news row in a fixed dialog: the title in bold, the date and a read-only scrolling
' text, with a close button that also answers Enter.
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims

''' <summary>
''' Shows one news item of the program to the user: its title, date and text.
''' </summary>
Public Class NewsDialog
    Inherits Form

    Private ReadOnly lblTitle As New Label With {.Dock = DockStyle.Top, .Height = 32, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 11, FontStyle.Bold)}
    Private ReadOnly lblDate As New Label With {.Dock = DockStyle.Top, .Height = 20}
    Private ReadOnly txtText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly btnClose As New Button With {.Dock = DockStyle.Bottom, .Text = "Закрыть", .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "Новости"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(520, 400)
        Padding = New Padding(8)
        ' Docking runs from the last added control back. The button takes the bottom first, then
        ' the title and the date stack at the top, and the text fills what is left.
        Controls.Add(txtText)
        Controls.Add(lblDate)
        Controls.Add(lblTitle)
        Controls.Add(btnClose)
        AcceptButton = btnClose
    End Sub

    ''' <summary>Fills the dialog from the news row.</summary>
    Public Sub SetNews(ByVal news As NewsDS.NewsRow)
        ' Null columns are tested first because the typed row's accessors throw on DBNull. A
        ' missing value shows as empty text.
        lblTitle.Text = If(news.IstitleNull(), String.Empty, news.title)
        lblDate.Text = If(news.Isnews_dateNull(), String.Empty, news.news_date.ToShortDateString())
        txtText.Text = If(news.IstextNull(), String.Empty, news.text)
    End Sub

End Class

End Namespace
