' Turns mail numbers into numeric sort keys: FillMailNumbers writes a key into the _mail_no column
' of every row of a MailOut or MailIn table, and NormalizeNumbers rewrites a string array with
' keys on the same scale. The numbering mask comes from the procedure record or from the caller
' and is kept in m_Mask, which the Apply helpers read, so it must be set before they run. With
' %ng%, the key is what remains after removing the text matched before and after that token. With
' %ny%, a year is combined with the number as year * 1000000000 + number. With no usable mask, the
' table path keeps every digit of the number text, and the array path converts each string as it
' is.
Imports System.Text.RegularExpressions
Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Data


Namespace CardIndex
    Public Class MailNumberProcessor

#Region "Declare"
        ''' <summary>
        ''' ToPattern turns each of these tokens into a digit pattern: \d{2}, \d{4}, \d+ and \d+ in
        ''' that order.
        ''' </summary>
        Private m_YearShortMask As String = "%y%" 'гг
        Private m_YearLongMask As String = "%Y%" 'гггг
        Private m_NumberMask As String = "%ng%" 'номер
        Private m_YearNumberMask As String = "%ny%" 'год и номер
        ''' <summary>
        ''' Set by FillMailNumbers or NormalizeNumbers and read by the Apply helpers, so two calls
        ''' on one instance running at once would interfere.
        ''' </summary>
        Private m_Mask As String 'маска
#End Region

        ''' <summary>
        ''' задает последовательность сортировки для писем
        ''' </summary>
        Public Sub FillMailNumbers(ByRef table As DataTable, ByVal manProcId As System.Guid)
            Dim procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
            ' Indexes the first procedure row, so a procedure must exist for manProcId; the table
            ' name then decides which of its two masks applies.
            procedureRow = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            ' A blank or whitespace-only mask counts as no mask, and a table with any name other
            ' than MailOut or MailIn always takes the digit fallback below.
            If (table.TableName = "MailOut" AndAlso Not procedureRow.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(procedureRow.mask_mail_out.Trim)) OrElse _
                (table.TableName = "MailIn" AndAlso Not procedureRow.Ismask_mail_inNull AndAlso Not String.IsNullOrEmpty(procedureRow.mask_mail_in.Trim)) Then
                If table.TableName = "MailOut" Then
                    Me.m_Mask = procedureRow.mask_mail_out
                Else
                    Me.m_Mask = procedureRow.mask_mail_in
                End If

                ' AndAlso binds tighter than OrElse, so %ng% is tried first and %ny% only when
                ' %ng% is absent or its helper returns False; a mask with neither token falls
                ' through to the fallback.
                If Me.m_Mask.Contains(Me.m_NumberMask) AndAlso Me.ApplyNumberMask(table) OrElse _
                    Me.m_Mask.Contains(Me.m_YearNumberMask) AndAlso Me.ApplyYearNumberMask(table) Then Exit Sub
            End If
            Dim row As DataRow
            For Each row In table.Rows
                Dim mailNumber As String = row("mail_number").ToString
                ' Fallback key: every digit is kept in its order, e.g. "N-12/3" gives "123" and so
                ' key 123.
                Dim digits As String = New String(mailNumber.Where(Function(ch) Char.IsDigit(ch)).ToArray)
                row("_mail_no") = StringUtil.CastStrToLong(digits)
            Next row
        End Sub
        ''' <summary>
        ''' Rewrites each element in place, trying %ng% and then %ny% as FillMailNumbers does; mask
        ''' must not be Nothing, since Contains is called on it. The no-token path passes each
        ''' string straight to CastStrToLong without keeping only the digits.
        ''' </summary>
        Public Sub NormalizeNumbers(ByRef numbers() As String, ByVal mask As String)
            Me.m_Mask = mask
            If Me.m_Mask.Contains(Me.m_NumberMask) AndAlso Me.ApplyNumberMask(numbers) Then Exit Sub
            If Me.m_Mask.Contains(Me.m_YearNumberMask) AndAlso Me.ApplyYearNumberMask(numbers) Then Exit Sub
            Dim lastIndex As Integer = numbers.Length - 1
            For i As Integer = 0 To lastIndex
                numbers(i) = StringUtil.CastStrToLong(numbers(i)).ToString
            Next
        End Sub

        Private Function ApplyNumberMask(ByRef table As DataTable) As Boolean
            ' Split with a limit of 2 yields the mask text before and after the first %ng%.
            Dim maskParts() As String = Split(Me.m_Mask, Me.m_NumberMask, 2)
            If maskParts.Length > 0 Then
                Dim regex_begin As Regex = Nothing
                Dim regex_end As Regex = Nothing
                Me.BuildRegexes(regex_begin, regex_end, maskParts)
                Dim row As DataRow
                For Each row In table.Rows
                    ' For mask "%ng%/%y%" the parts are "" and "/%y%", so the regexes are ^ and
                    ' /\d{2}$, and "15/23" is stripped to "15", giving key 15.
                    Dim numberText As String = Me.StripMask(regex_begin, regex_end, row("mail_number").ToString)
                    row("_mail_no") = StringUtil.CastStrToLong(numberText)
                Next row
                Return True
            End If
            Return False
        End Function
        Private Function ApplyNumberMask(ByRef numbers() As String) As Boolean
            Dim maskParts() As String = Split(Me.m_Mask, Me.m_NumberMask, 2)
            If maskParts.Length > 0 Then
                Dim regex_begin As Regex = Nothing
                Dim regex_end As Regex = Nothing
                Me.BuildRegexes(regex_begin, regex_end, maskParts)
                Dim lastIndex As Integer = numbers.Length - 1
                For i As Integer = 0 To lastIndex
                    Dim numberText As String = Me.StripMask(regex_begin, regex_end, numbers(i))
                    ' The Long key is stored back into the string array as its decimal text.
                    numbers(i) = StringUtil.CastStrToLong(numberText)
                Next
                Return True
            End If
            Return False
        End Function
        Private Function ApplyYearNumberMask(ByRef table As DataTable) As Boolean
            Dim maskParts() As String = Split(Me.m_Mask, Me.m_YearNumberMask, 2)
            If maskParts.Length > 0 Then
                Dim regex_begin As Regex = Nothing
                Dim regex_end As Regex = Nothing
                Me.BuildRegexes(regex_begin, regex_end, maskParts)
                Dim hasYear As Boolean = False
                Dim yearParts() As String = Nothing 'массив неизвестных значений
                ' The year comes from the number text itself when the mask also holds %y% or %Y%;
                ' %y% is chosen when both are present.
                If Me.m_Mask.Contains(Me.m_YearShortMask) Then 'гг
                    yearParts = Split(Me.m_Mask, Me.m_YearShortMask, 2)
                    hasYear = True
                ElseIf Me.m_Mask.Contains(Me.m_YearLongMask) Then 'гггг
                    yearParts = Split(Me.m_Mask, Me.m_YearLongMask, 2)
                    hasYear = True
                End If
                Dim yearBeginRegex As Regex = Nothing
                Dim yearEndRegex As Regex = Nothing
                If hasYear Then
                    Me.BuildRegexes(yearBeginRegex, yearEndRegex, yearParts)
                End If

                Dim row As DataRow
                For Each row In table.Rows
                    Dim yearText As String
                    If hasYear Then 'год в номере
                        yearText = Me.StripMask(yearBeginRegex, yearEndRegex, row("mail_number").ToString)
                    Else 'год из даты
                        ' No year token: MailIn rows take receipt_date first and send_date second,
                        ' and other tables use the reverse order.
                        If row.Table.TableName = "MailIn" Then
                            yearText = Me.GetYear(row, "receipt_date", "send_date")
                        Else
                            yearText = Me.GetYear(row, "send_date", "receipt_date")
                        End If
                    End If
                    Dim numberText As String = Me.StripMask(regex_begin, regex_end, row("mail_number").ToString)
                    ' Shifting the year by nine decimal places orders keys by year first, then by
                    ' number within the year, while the number stays below 1000000000. E.g. mask
                    ' "%ny%/%y%" and "42/15": the number regexes ^ and /\d{2}$ leave "42", the
                    ' year regexes ^\d+/ and $ leave "15", so the key is 15000000042.
                    row("_mail_no") = StringUtil.CastStrToLong(yearText) * 1000000000L + StringUtil.CastStrToLong(numberText)
                Next row
                Return True
            End If
            Return False
        End Function
        Private Function ApplyYearNumberMask(ByRef numbers() As String) As Boolean
            Dim maskParts() As String = Split(Me.m_Mask, Me.m_YearNumberMask, 2)
            If maskParts.Length > 0 Then
                Dim regex_begin As Regex = Nothing
                Dim regex_end As Regex = Nothing
                Me.BuildRegexes(regex_begin, regex_end, maskParts)
                Dim hasYear As Boolean = False
                Dim yearParts() As String = Nothing 'массив неизвестных значений
                If Me.m_Mask.Contains(Me.m_YearShortMask) Then 'гг
                    yearParts = Split(Me.m_Mask, Me.m_YearShortMask, 2)
                    hasYear = True
                ElseIf Me.m_Mask.Contains(Me.m_YearLongMask) Then 'гггг
                    yearParts = Split(Me.m_Mask, Me.m_YearLongMask, 2)
                    hasYear = True
                End If
                Dim yearBeginRegex As Regex = Nothing
                Dim yearEndRegex As Regex = Nothing
                If hasYear Then
                    Me.BuildRegexes(yearBeginRegex, yearEndRegex, yearParts)
                End If

                Dim lastIndex As Integer = numbers.Length - 1
                For i As Integer = 0 To lastIndex
                    Dim yearText As String = String.Empty
                    If hasYear Then 'год в номере
                        yearText = Me.StripMask(yearBeginRegex, yearEndRegex, numbers(i))
                    Else 'текущий год
                        ' The array path has no date fields, so without a year token the current
                        ' year is used.
                        yearText = DateTime.Now.Year
                    End If
                    Dim numberText As String = Me.StripMask(regex_begin, regex_end, numbers(i))
                    numbers(i) = StringUtil.CastStrToLong(yearText) * 1000000000L + StringUtil.CastStrToLong(numberText)
                Next
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the year of firstField, else of secondField, else the current year, as text; a
        ''' non-null field must convert with CDate.
        ''' </summary>
        Private Function GetYear(ByVal row As DataRow, ByVal firstField As String, ByVal secondField As String) As String
            Dim year As String = DateTime.Now.Year
            If row(firstField) Is DBNull.Value Then
                If row(secondField) IsNot DBNull.Value Then year = CDate(row(secondField)).Year
            Else
                year = CDate(row(firstField)).Year
            End If
            Return year
        End Function

        ''' <summary>
        ''' With two parts, as the Apply helpers pass, the text before the token is anchored at the
        ''' start and the text after it at the end, so that StripMask leaves only the token's
        ''' digits.
        ''' </summary>
        Private Sub BuildRegexes(ByRef beginRegex As Regex, ByRef endRegex As Regex, ByVal parts() As String)
            Dim beginPattern As String = Me.ToPattern(parts(0))
            Dim startAnchor As New Regex("^")
            If parts.Length = 1 Then
                If startAnchor.Match(beginPattern).Length > 0 Then
                    beginRegex = New Regex("^" & beginPattern)
                    endRegex = New Regex("$")
                Else
                    beginRegex = startAnchor
                    endRegex = New Regex(beginPattern & "$")
                End If
            Else 'полная маска 1-22/22
                Dim endPattern As String = Me.ToPattern(parts(1))
                beginRegex = New Regex("^" & beginPattern)
                endRegex = New Regex(endPattern & "$")
            End If
        End Sub
        Private Function ToPattern(ByVal part As String) As String
            ' Empty parts come back unchanged, so an empty prefix yields the bare ^ anchor and an
            ' empty suffix the bare $ anchor.
            If part.Length > 0 Then
                Return part.Replace(Me.m_YearShortMask, "\d{2}").Replace(Me.m_YearLongMask, "\d{4}").Replace(Me.m_NumberMask, "\d+").Replace(Me.m_YearNumberMask, "\d+")
            End If
            Return part
        End Function
        Private Function StripMask(ByVal beginRegex As Regex, ByVal endRegex As Regex, ByVal value As String) As String
            Dim stripped As String = value
            ' The start match is removed first, then the end match; text that matches neither
            ' passes through unchanged to CastStrToLong.
            stripped = beginRegex.Replace(stripped, String.Empty)
            stripped = endRegex.Replace(stripped, String.Empty)
            Return stripped
        End Function
    End Class

End Namespace
