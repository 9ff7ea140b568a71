Imports System.Drawing

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The calendar button of GALRIRIX.Common.Controls that writes the picked date in the form
    ''' DateFormat names (Util.GetDate) instead of the short date of the culture.
    ''' </summary>
    Public Class DatePicker
        Inherits GALRIRIX.Common.Controls.DatePicker

        Public Property DateFormat As Util.DateFormat = Util.DateFormat.Default

        ''' <summary>A date was picked, given in DateFormat; a handler that writes it itself sets handled.</summary>
        Public Event InsertDate(ByVal value As String, ByRef handled As Boolean)

        Public Sub New()
            ' Runs after the base's own click handler, which has just opened the popup.
            AddHandler Controls(0).Click, AddressOf Picture_Click
        End Sub

        Private Sub Picture_Click(ByVal sender As Object, ByVal e As EventArgs)
            If _popup IsNot Nothing Then AddHandler _popup.Closed, AddressOf Popup_Closed
        End Sub

        ''' <summary>The base has written the date into the control on the left; this rewrites it in DateFormat.</summary>
        Private Sub Popup_Closed(ByVal sender As Object, ByVal e As EventArgs)
            Dim popup As FormCalendarPopup = DirectCast(sender, FormCalendarPopup)
            If popup.DialogResult <> DialogResult.OK Then Return
            Dim handled As Boolean = False
            RaiseEvent InsertDate(Util.GetDate(popup.Value, DateFormat), handled)
            If handled Then Return
            Dim host As Control = If(Parent, ParentForm)
            Dim target As Control = host.GetChildAtPoint(host.PointToClient(PointToScreen(New Point(-16, Height \ 2))))
            If target IsNot Nothing AndAlso target.Text <> String.Empty Then target.Text = Util.GetDate(popup.Value, DateFormat)
        End Sub

    End Class

End Namespace
