' Turns financial-analysis data into report pieces. CreateChartFile renders a chart through
' ImageUtils, saves it as a PNG in a support folder and returns only the file name. The other
' members append HTML table markup to a StringBuilder or return a single cell. AppendSeriesTable
' lays a date/value series out in blocks of six columns, and the remaining helpers build single
' rows and cells without keeping state between calls.
Imports GALRIRIX.GARTARO.Reports
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Global.ReportHelpers
    Friend Module FAReportHelper

        Function CreateChartFile(ByVal Title As String, ByVal Data As Object, ByVal SupportFolderName As String, ByVal Prefix As String, Optional ByVal FormatWithScale As Boolean = False, Optional ByVal FormatAsPercent As Boolean = False, Optional ByVal PieChart As Boolean = False, Optional ByVal IsColor As Boolean = True, Optional ByVal CrossChart As Boolean = False) As String
            Dim FileName As String
            Dim img As Bitmap
            Dim f As Font = New Font(GALRIRIX.GARTARO.Common.Settings.Instance.AFontFamily, GALRIRIX.GARTARO.Common.Settings.Instance.AFontSize, FontStyle.Bold, GraphicsUnit.Point, CType(204, Byte))
            ' The first set flag wins: pie, then cross, then scaled two-decimal format, then
            ' percent, and otherwise whole numbers; pie charts are 640x240 and all others 640x480.
            If PieChart Then
                img = GALRIRIX.GARTARO.Reports.ImageUtils.CreatePieImage(640, 240, Title, f, Data, "", False)
            ElseIf CrossChart Then
                img = GALRIRIX.GARTARO.Reports.ImageUtils.CreateCrossGraphImage(640, 480, Title, f, Data)
            ElseIf FormatWithScale Then
                img = GALRIRIX.GARTARO.Reports.ImageUtils.CreateGraphImage(640, 480, Title, f, Data, "{0:#,###,##0.00}")
            ElseIf FormatAsPercent Then
                img = GALRIRIX.GARTARO.Reports.ImageUtils.CreateGraphImage(640, 480, Title, f, Data, "{0:P}")
            Else
                img = GALRIRIX.GARTARO.Reports.ImageUtils.CreateGraphImage(640, 480, Title, f, Data, "{0:#,###,###,###,##0}")
            End If
            Dim ms As MemoryStream = New MemoryStream
            Try
                img.Save(ms, ImageFormat.Png)
                ms.Flush()
                ' The name is "fa", the prefix and the current tick count, so calls with the same
                ' prefix get distinct names as long as the ticks differ.
                FileName = "fa" & Prefix & GALRIRIX.GARTARO.Reports.BaseGenerator.TimeProvider.Now.Ticks & ".png"
                Dim fs As FileStream = New FileStream(Path.Combine(SupportFolderName, FileName), FileMode.OpenOrCreate)
                Try
                    ' Write takes an Integer count, so a stream of Integer.MaxValue bytes or more
                    ' is rejected instead of being written.
                    If ms.Length >= Integer.MaxValue Then
                        Throw New System.Exception("Размер картинки больше 2Г.")
                    End If
                    fs.Write(ms.GetBuffer(), 0, CType(ms.Length, Integer))
                Finally
                    fs.Close()
                End Try
            Finally
                ms.Close()
                img.Dispose()
                f.Dispose()
            End Try
            Return FileName
        End Function

        Sub AppendSeriesTable(ByRef output As System.Text.StringBuilder, ByVal data As GALRIRIX.GARTARO.Reports.DateValueSeries, Optional ByVal fmtPercent As Boolean = False, Optional ByVal fmtSkipNegative As Boolean = False)
            Dim c As Integer
            Dim countPrintLine As Integer
            Dim numPrintLine As Integer
            Dim dates As New ArrayList
            Dim values As New ArrayList
            Dim str As String
            Dim dbl As Double
            Dim value As String
            str = ""
            c = 0
            str = "<tr bgcolor=#E8E8E8><td width=100 align=center>периоды</td>"
            ' After this loop c equals data.Count, which the leftover checks below rely on; for
            ' example, 8 points give one full header row of six dates and a partial row of two.
            For c = 0 To data.Count - 1
                If (c + 1) Mod 6 = 0 Then
                    str += "<td width=100 align=center>" & data.Item(c).Date.ToString("dd.MM.yy") & "</td></tr>" & vbNewLine
                    dates.Add(str)
                    str = "<tr bgcolor=#E8E8E8><td width=100 align=center>периоды</td>"
                Else
                    str += "<td width=100 align=center>" & data.Item(c).Date.ToString("dd.MM.yy") & "</td>"
                End If
            Next
            ' With 8 points, 8 Mod 6 = 2 and one full row exists, so a colspan=4 filler keeps the
            ' last row as wide as the others; fewer than six points get no filler, and zero points
            ' produce no row.
            If c Mod 6 <> 0 Then
                If dates.Count > 0 Then
                    str += "<td colspan=" & 6 - (c Mod 6) & ">&nbsp;</td>"
                End If
                str += "</tr>" & vbNewLine
                dates.Add(str)
            End If

            c = 0
            str = "<tr><td width=100 align=center>значение</td>"
            For c = 0 To data.Count - 1
                dbl = data.Item(c).Value
                If fmtPercent Then dbl *= 100
                ' With fmtSkipNegative only values above zero are printed, and zero or negatives
                ' become a dash that never gets the percent sign; with fmtPercent, 0.125 becomes
                ' 12.5 followed by %.
                If fmtSkipNegative Then If dbl > 0 Then value = dbl.ToString Else value = "-" Else value = dbl.ToString
                If fmtPercent Then If value <> "-" Then value += "%"

                If (c + 1) Mod 6 = 0 Then
                    str += "<td align=center>" & value & "</td></tr>" & vbNewLine
                    values.Add(str)
                    str = "<tr><td align=center>значение</td>"
                Else
                    str += "<td align=center>" & value & "</td>"
                End If
            Next

            If c Mod 6 <> 0 Then
                If values.Count > 0 Then
                    str += "<td colspan=" & 6 - (c Mod 6) & ">&nbsp;</td>"
                End If
                str += "</tr>" & vbNewLine
                values.Add(str)
            End If

            output.Append("<table border=" & Chr(34) & "1" & Chr(34) & " cellspacing=" & Chr(34) & "0" & Chr(34) & " cellpadding=" & Chr(34) & "3" & Chr(34) & ">")
            countPrintLine = dates.Count
            ' Both lists break on the same six-point boundaries, so each header row is followed by
            ' the value row for the same points.
            For numPrintLine = 0 To countPrintLine - 1
                output.Append(dates(numPrintLine))
                output.Append(values(numPrintLine))
            Next
            output.Append("</table>")
        End Sub

        Sub AppendPeriodRow(ByVal caption As String, ByRef output As System.Text.StringBuilder, ByRef periods As System.Collections.ArrayList, ByRef arr As System.Collections.ArrayList)

            Dim i As Integer = 0
            Dim tmpStr As String
            Dim curStr As String = ""
            output.Append("<tr>")
            output.Append("<td>" & caption & "</td><td valign=center align=center><table border=1 rules=rows class=inner>")
            For Each tmpStr In periods
                If i = 0 Then
                    ' Only the first period fragment has class=inner replaced by class=firstrow,
                    ' and each fragment is followed by the arr item at the same index, so arr
                    ' needs at least as many items as periods.
                    curStr += tmpStr.Replace("class=inner", "class=firstrow")
                Else
                    curStr += tmpStr
                End If
                curStr += CStr(arr.Item(i))
                i += 1
            Next
            output.Append(curStr & "</table></td></tr>")
        End Sub

        Sub AppendCreditorRow(ByVal output As System.Text.StringBuilder, ByVal creditorName As String, ByVal sum_value As Double, ByVal total_sum As Double, ByVal total_fine_sum As Double)
            output.Append("<tr>")
            output.Append("<td>" & creditorName & "</td>")
            output.Append("<td>" & sum_value & "</td>")
            ' Adding Double.Epsilon turns 0/0 into 0% instead of NaN when both the sum and the
            ' total are zero; shares are rounded to two decimals.
            output.Append("<td>" & Math.Round(sum_value / (total_sum + Double.Epsilon) * 100, 2) & "%</td>")
            output.Append("<td>" & Math.Round(sum_value / (total_fine_sum + Double.Epsilon) * 100, 2) & "%</td>")
        End Sub

        Function FormatValueCell(ByVal value As Double, Optional ByVal isEndl As Boolean = False, Optional ByVal percent As Double = -1) As String
            Dim str As String = "<td class=inner width=100 align=center>" & Math.Round(value, 2).ToString()
            ' The default of -1 means no percent, and any value of zero or more is shown unrounded
            ' in parentheses, so 3.14159 with 12 gives 3.14 (12).
            If percent >= 0 Then
                str = str & " (" & percent.ToString() & ")"
            End If
            str += "</td>"
            If isEndl Then
                str += "</tr>" & vbNewLine
            End If
            Return str
        End Function

    End Module
End Namespace
