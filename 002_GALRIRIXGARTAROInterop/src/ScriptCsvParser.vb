Option Explicit On
Option Strict On
Imports System.IO
Imports System.Text

Namespace GALRIRIX.GARTARO.Interop
''' <summary>
''' Представляет объект, производящий построчный разбор файла скрипта в формате CSV
''' </summary>
Public Class ScriptCsvParser
    Public Const FIELD_SEPARATOR As Char = ";"c
    Public Const TEXT_DELIMITER As Char = """"c

    Private scriptPath As String
    Private sr As StreamReader
    Private iStmtNum As Long
    Private headerFields As ArrayList
    Private lastErrorMessage As String
    Public CurrentLine As Integer
    Public Sub New(ByVal scriptPath As String)
        Me.scriptPath = scriptPath
        lastErrorMessage = Nothing
    End Sub
    ''' <summary>
    ''' Возвращает номер выражения, следующего за выражением, обработанным предыдущим вызовом [NextStatement()]
    ''' </summary>
    Public ReadOnly Property StatementNumber() As Long
        Get
            Return iStmtNum
        End Get
    End Property
    ''' <summary>
    ''' Если строка начинается и оканчивается символом TEXT_DELIMITER, то удаляет с обоих сторон этот символ
    ''' </summary>
    Private Function RemoveTextDelimiters(ByVal str As String) As String
        If str.StartsWith(TEXT_DELIMITER) AndAlso _
            str.EndsWith(TEXT_DELIMITER) Then
            Return str.Substring(1, str.Length - 2)
        Else
            Return str
        End If
    End Function
    Public Function GetLastError() As String
        Return lastErrorMessage
    End Function
    ''' <summary>
    ''' Открывает файл скрипта и проверяет заголовок на корректность.
    ''' Если нельзя открыть файл или заголовок файла имеет неверный формат,
    ''' вернёт False.
    ''' </summary>
    ''' <returns></returns>
    Public Function Open() As Boolean
        Dim aValues() As String, value As String
        Dim sHeader As String

        Try
            ' Encoding.Default is the system ANSI code page; False turns off byte order mark
            ' detection.
            sr = New StreamReader(scriptPath, Encoding.Default, False, 32768)
            CurrentLine = 1
            iStmtNum = 0
            headerFields = New ArrayList()

            sHeader = CStr(sr.ReadLine())
            If IsNothing(sHeader) Then
                lastErrorMessage = "Неверный формат файла (ошибка в строке 1)."
                Close()
                Return False
            Else
                iStmtNum = 0

                aValues = sHeader.Split(FIELD_SEPARATOR)
                For Each value In aValues
                    value = RemoveTextDelimiters(value)
                    Select Case value
                        Case "LINE", "DATESTART", "DATEEND", "SUMSTART", "SUMEND", "DATECUR", "DATEPAST", "SUMCUR", "SUMPAST"
                        Case Else
                            lastErrorMessage = "Неверный формат файла (ошибка в строке 1)."
                            Close()
                            Return False
                    End Select
                    headerFields.Add(value)
                Next

                ' Every header name must be in the list above, and there must be exactly 3 or 5 of
                ' them.
                If headerFields.Count <> 5 AndAlso headerFields.Count <> 3 Then
                    lastErrorMessage = "Неверный формат файла (ошибка в строке 1)."
                    Close()
                    Return False
                End If

                Return True
            End If
        Catch ex As Exception
            lastErrorMessage = "Неверный формат файла (ошибка в строке 1)."
            Return False
        End Try
    End Function
    Public Sub Close()
        If Not IsNothing(sr) Then
            sr.Close()
            headerFields = Nothing
        End If
        sr = Nothing
    End Sub
    ''' <summary>
    ''' Считывает очередное выражение файла или прочитает значения последнего выражения повторно
    ''' </summary>
    ''' <returns>
    ''' Если файл прочитан и больше нет выражений, то вернёт Nothing.
    ''' Если в строке файла содержится неверное количество полей, то вернёт Nothing.
    ''' Иначе вернёт коллекцию значений полей выражения.
    ''' Если значение пустое, то значением свойства будет Nothing.
    ''' Значения полей в возвращаемой коллекции сохраняются в том виде, в котором они указаны в файле.
    ''' </returns>
    Public Function NextStatement() As ArrayList
        Dim sb As New StringBuilder()
        ' headerFields is read outside the Try, so this may only be called after Open returned
        ' True.
        Dim tokenValues As New ArrayList(headerFields.Count)
        Dim tokenBuilder As StringBuilder

        Try
            If sr.Peek() = -1 Then
                Return Nothing
            End If

            iStmtNum += 1

            Dim iChar, iCharPos As Integer, cur As Char, bTDOpened As Boolean, bTDClosed As Boolean
            iCharPos = 0
            tokenBuilder = New StringBuilder()
            bTDOpened = False : bTDClosed = False
            CurrentLine += 1

            Do
                iChar = sr.Read()
                If iChar = -1 Then
                    Exit Do
                End If

                cur = ChrW(iChar)

                ' A quote at field start opens quoting; the next quote marks it closed, and a
                ' quote right after that is appended as one literal quote, so "a""b" yields a"b.
                If cur = TEXT_DELIMITER Then
                    If iCharPos = 0 Then
                        bTDOpened = True : bTDClosed = False
                    ElseIf bTDClosed Then
                        tokenBuilder.Append(TEXT_DELIMITER)
                        bTDClosed = False
                    ElseIf bTDOpened Then
                        '# включено проверять на закрытие кавычек
                        bTDClosed = True
                    End If
                ElseIf cur = FIELD_SEPARATOR Then
                    If bTDOpened AndAlso Not bTDClosed Then
                        tokenBuilder.Append(cur)
                    Else
                        ' A field with no characters is stored as Nothing, while a quoted empty
                        ' field "" is stored as an empty string.
                        If iCharPos = 0 Then
                            tokenValues.Add(Nothing)
                        Else
                            tokenValues.Add(tokenBuilder.ToString())
                        End If
                        tokenBuilder.Length = 0
                        ' Set to -1 so the increment at the loop end makes it 0, letting the next
                        ' character count as the start of a new field.
                        iCharPos = -1
                        bTDOpened = False : bTDClosed = False
                    End If
                ElseIf cur = ControlChars.Cr Then
                    '# Если строка не закончена кавычкой - Excel так делает
                    If bTDOpened AndAlso Not bTDClosed Then
                        tokenBuilder.Append(ControlChars.Cr)
                        If sr.Peek = Asc(ControlChars.Lf) Then
                            sr.Read()
                            tokenBuilder.Append(ControlChars.Lf)
                        End If
                    Else
                        ' Only CR ends a record outside quotes; CRLF is consumed as one break, and
                        ' a bare LF is kept as data.
                        If sr.Peek = Asc(ControlChars.Lf) Then sr.Read()
                        Exit Do
                    End If
                Else
                    tokenBuilder.Append(cur)
                End If

                iCharPos += 1
            Loop

            ' The last field has no trailing separator, so it is added here, both at a line break
            ' and at end of file.
            If iCharPos = 0 Then
                tokenValues.Add(Nothing)
            Else
                tokenValues.Add(tokenBuilder.ToString())
            End If

            tokenBuilder = Nothing

            ' Returning Nothing here looks the same as end of file to callers; the message set
            ' here is what tells them apart.
            If tokenValues.Count <> headerFields.Count Then
                lastErrorMessage = "Количество значений (" & tokenValues.Count & ") не соответствует количеству полей (" & headerFields.Count & "), импорт файла не завершён (ошибка в строке " & CurrentLine & ")."
                Return Nothing
            End If
        Catch ex As Exception
            lastErrorMessage = "Неверный формат файла (ошибка в строке " & CurrentLine & ")."
            Return Nothing
        End Try

        Return tokenValues
    End Function
End Class
End Namespace
