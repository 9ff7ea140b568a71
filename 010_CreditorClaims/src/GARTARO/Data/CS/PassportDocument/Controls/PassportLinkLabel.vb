Imports GALRIRIX.GARTARO.Domain.PassportDocument

Namespace GARTARO.Data.CS.PassportDocument.Controls
''' <summary>
''' Shows a passport as a link; a click opens PassportDocumentForm, and its OK takes the passport
''' and raises PassportSavedByForm. IsShortMode shows and edits series and number only.
''' </summary>
Public Class PassportLinkLabel
    Inherits LinkLabel

    Private Const EmptyText As String = "Кликните, чтобы указать данные"
    Private _passport As New PassportInfo()

    Public Event PassportSavedByForm As EventHandler

    Public Property IsShortMode As Boolean
    Public Property SupportIsActive As Boolean
    Public Property Token As String

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property Passport As PassportInfo
        Get
            Return _passport
        End Get
        Set(ByVal value As PassportInfo)
            _passport = If(value, New PassportInfo())
            Text = If(_passport.IsEmpty, EmptyText, _passport.ToText(IsShortMode))
        End Set
    End Property

    Protected Overrides Sub OnLinkClicked(ByVal e As LinkLabelLinkClickedEventArgs)
        MyBase.OnLinkClicked(e)
        Using form As New Forms.PassportDocumentForm(Passport, Token, SupportIsActive, IsShortMode)
            If form.ShowDialog(FindForm()) <> DialogResult.OK Then Return
            Passport = form.PassportInfo
        End Using
        RaiseEvent PassportSavedByForm(Me, EventArgs.Empty)
    End Sub
End Class
End Namespace
