Namespace CreditorClaims
''' <summary>The calendar window the service menu opens beside the main window (not modal).</summary>
Public Class ReportForm
    Inherits Form

    Public Sub New()
        Text = "Календарь"
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        Dim calendar As New MonthCalendar With {.CalendarDimensions = New Size(3, 1), .Location = New Point(0, 0)}
        Controls.Add(calendar)
        ClientSize = calendar.Size
    End Sub
End Class
End Namespace
