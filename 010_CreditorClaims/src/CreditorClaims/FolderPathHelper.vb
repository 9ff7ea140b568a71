Imports System.IO
Imports System.Text.RegularExpressions

Namespace CreditorClaims
    Public Class FolderPathHelper
        ''' <summary>
        ''' Метод возвращает путь к диску или каталогу верхнего уровня.
        ''' </summary>
        ''' <param name="instr">Полный путь каталога или имя файла в этом каталоге.</param>
        ''' <returns></returns>
        ''' <remarks>Применение - при подсчете суммарных размеров директорий верхнего уровня.</remarks>
        Public Shared Function GetTopFolder(instr As String) As String
            ' A drive root is returned unchanged. Otherwise the loop climbs parents until the
            ' parent is the root, e.g. C:\Windows\System32\drivers gives C:\Windows.
            If Not IsDriveRoot(instr) Then
                Dim rootDir As String
                Do
                    rootDir = Directory.GetDirectoryRoot(instr)
                    If Directory.GetParent(instr).FullName = rootDir Then
                        Exit Do
                    Else
                        instr = Directory.GetParent(instr).FullName
                    End If
                Loop
            End If
            Return instr
        End Function
        ''' <summary>
        ''' Метод проверяет, является ли заданный путь  к "вершине" иерархии
        ''' папок Windows. 
        ''' </summary>
        ''' <param name="instr">
        ''' instr    строка, в которой проверяется наличие пути
        ''' </param>
        ''' <returns></returns>
        Public Shared Function IsDriveRoot(instr As String) As Boolean
            ' This is an exact string comparison, so only a path written the same way as its root,
            ' such as C:\, counts as a root.
            Return instr = Directory.GetDirectoryRoot(instr)
        End Function
        ''' <summary>
        ''' Метод проверяет, является ли заданный путь дочерней папкой Windows\System.
        ''' </summary>
        ''' <param name="instr">
        ''' instr    строка, в которой проверяется наличие пути
        ''' </param>
        ''' <returns></returns>
        Public Shared Function IsOutsideSystemFolder(instr As String) As Boolean
            ' An empty string gives True, and so does Nothing, because VB compares Nothing as
            ' equal to an empty string.
            If instr <> String.Empty Then
                ' Only the top-level folder itself matches, e.g. C:\Windows for
                ' C:\Windows\System32. The test compares normalized strings; it does not check
                ' containment.
                Return Not IsSamePath(instr, GetTopFolder(System.Environment.GetFolderPath(Environment.SpecialFolder.System)))
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Публичный метод проверяет, является ли заданный путь дочерней
        ''' папкой Program Files, System Files, CommonFiles или CommonAppData
        '''  </summary>
        ''' <param name="instr">
        ''' instr   строка, в которой проверяется наличие пути
        ''' </param>
        ''' <returns></returns>
        Public Shared Function IsOutsideProgramFolders(instr As String) As Boolean
            If instr <> String.Empty Then
                ' Because this uses And rather than AndAlso, all three folders are always
                ' resolved. Each one is reduced to its top-level folder, e.g. C:\Program Files.
                Return Not IsSamePath(instr, GetTopFolder(System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))) And Not IsSamePath(instr, GetTopFolder(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles))) And Not IsSamePath(instr, GetTopFolder(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)))
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Публичный метод проверяет, является ли заданный путь дочерней папкой
        ''' "Мои документы"
        ''' </summary>
        ''' <param name="instr"></param>
        ''' <returns></returns>
        Public Shared Function IsOutsideUserFolders(instr As String) As Boolean
            If instr <> String.Empty Then
                ' These folders are compared as they are, without reducing them to a top-level
                ' folder.
                Return Not IsSamePath(instr, System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)) And Not IsSamePath(instr, System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) And Not IsSamePath(instr, System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Метод возвращает путь к диску или каталогу верхнего уровня
        ''' </summary>
        ''' <param name="instr">полный путь каталога или имя файла в этом каталоге</param>
        ''' <returns></returns>
        Public Shared Function GetFolderOrParent(instr As String) As String
            If IsDriveRoot(instr) Then
                Return instr
            Else
                ' A non-root path gives its parent, e.g. C:\docs\a.doc gives C:\docs.
                Return Directory.GetParent(instr).FullName
            End If
        End Function

        ''' <summary>
        ''' Функция проверяет совпадение пути1 и пути2 без учета регистра
        ''' </summary>
        ''' <param name="path1">строка пути 1</param>
        ''' <param name="path2">строка пути 2</param>
        ''' <returns>True- путь1 совпадает с путем2</returns>
        Public Shared Function IsSamePath(path1 As String, path2 As String) As Boolean
            ' Two paths match only as normalized strings. C:/Temp/ and c:\temp match, but relative
            ' paths and .. are not resolved.
            If NormalizePath(path1) = NormalizePath(path2) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Приведение строки пути к нормализованному виду.
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function NormalizePath(instr As String) As String
            ' instr must not be Nothing, because Replace is called on it directly.
            Dim outstr As String = instr.Replace("/", "\")
            ' Without this guard, an empty string would reach Substring(0, -1), since LastIndexOf
            ' gives -1 and Length - 1 is also -1.
            If instr <> String.Empty Then
                ' Only one trailing separator is removed, so C:\ becomes c: and C:\a\\ becomes
                ' c:\a\.
                If outstr.LastIndexOf("\") = (outstr.Length - 1) Then
                    outstr = outstr.Substring(0, outstr.Length - 1)
                End If
            End If
            Return outstr.ToLower
        End Function

        ''' <summary>
        ''' Если введен недопустимый путь или имя файла, то исключение
        ''' </summary>
        ''' <param name="condition"></param>
        ''' <param name="Message"></param>
        Public Shared Sub ThrowIfTrue(condition As Boolean, message As String)
            If condition Then
                Throw New ApplicationException(message)
            End If
        End Sub

        ''' <summary>
        ''' A new array is built on every call, so a caller that changes it does not affect other
        ''' checks.
        ''' </summary>
        Public Shared ReadOnly Property InvalidLastFileNameChars As Char()
            Get
                Return New Char() {" "c, "."c}
            End Get
        End Property
        ''' <summary>
        ''' Проверка, чтобы последний символ строки не был одним из :\/
        ''' </summary>
        ''' <param name="Instr"></param>
        ''' <returns></returns>
        Public Shared Function DoesNotEndWithSeparator(Instr As String) As Boolean
            ' An empty string returns False, because -1 equals Length - 1. C: returns False and
            ' C:\a returns True.
            If Instr.LastIndexOfAny(New [Char]() {"\"c, "/"c, ":"c}) = (Instr.Length - 1) Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Проверка стринга на недопустимые символы
        ''' </summary>
        ''' <param name="Instr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsValidFileName(Instr As String) As Boolean
            ' Backslash, slash and colon are not rejected, so a full path can pass. An empty
            ' string or a name such as report. returns False.
            If (Instr.IndexOfAny(New [Char]() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c}) >= 0) Or (Instr.LastIndexOfAny(InvalidLastFileNameChars) = (Instr.Length - 1)) Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Замена неверного символа в имени файла на символ  
        ''' </summary>
        ''' <param name="Instr"></param>
        ''' <returns></returns>
        Public Shared Function ReplaceInvalidChars(Instr As String, replaceChar As Char) As String
            Dim builder As New System.Text.StringBuilder
            Dim InvalidChars = New [Char]() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c}
            For Each c As Char In Instr
                ' Each invalid character is replaced one-for-one by replaceChar. Trailing spaces
                ' and dots are left as they are.
                If Array.Exists(InvalidChars, Function(ch) ch.CompareTo(c) = 0) Then
                    builder.Append(replaceChar)
                Else
                    builder.Append(c)
                End If
            Next
            ' CR and LF are removed rather than replaced, so the result can be shorter, e.g. a*b
            ' plus CRLF with _ gives a_b.
            Return Regex.Replace(Regex.Replace(builder.ToString(), "\r", ""), "\n", "")
        End Function


    End Class
End Namespace
