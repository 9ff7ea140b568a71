' Parses one tab-separated line of a debtor worker list into a DebtorWorker and records in
' HasError whether the row is usable. The shared Create factory filters out blank and caption
' rows, and the constructor maps columns by position to fields. The name, date and value helpers
' clean each field and can already set HasError while parsing. ValidateFields then runs the rule
' objects in a fixed order, and the first failure stops it. Callers read HasError and SourceText
' to decide what to import.
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS.DebtorWorkers.Models
Imports GARTARO.Data.CS.DebtorWorkers.Validation
Imports GARTARO.Data.CS.DebtorWorkers.WorkerProps
Imports GALRIRIX.GARTARO.Domain.Debtor.Worker

Namespace CourtRecords
Public NotInheritable Class DebtorImportRow
    Inherits DebtorWorker

    ''' <summary>
    ''' Each rule instance belongs to one row. ValidateFields changes the Enabled flag on the series
    ''' and number rules, so sharing them across rows would leak one row's setting into another.
    ''' </summary>
    Private ReadOnly _innRule As INNRule = New INNRule()
    Private ReadOnly _snilsRule As SNILSRule = New SNILSRule()
    Private ReadOnly _requiredRule As RequireRule = New RequireRule()
    Private ReadOnly _notDigitRule As NotDigitRule = New NotDigitRule()
    Private ReadOnly _symbolsRule As SymbolsRule = New SymbolsRule() With {.AllowedChars = "' ', -"}
    Private ReadOnly _seriesRule As MinLengthRule = New MinLengthRule() With {.MinLength = 4, .MustBeDigits = True}
    Private ReadOnly _numberRule As MinLengthRule = New MinLengthRule() With {.MinLength = 6, .MustBeDigits = True}
    Private ReadOnly _codeRule As MinLengthRule = New MinLengthRule() With {.MinLength = 6, .MustBeDigits = True}
    Private ReadOnly _dateRule As DateRule = New DateRule() With {.CanBeEmpty = True, .MinDate = DateTime.Parse("01.01.1970").Date}
    ''' <summary>
    ''' This list is loaded once for the whole type and reused for every row's document type lookup.
    ''' </summary>
    Private Shared ReadOnly _passports As IEnumerable(Of Passport) = WorkerPropsViewModel.GetAllPassports
    ''' <summary>
    ''' An empty line, or a line with fewer than two columns, is kept as an error row rather than
    ''' rejected. Only Create returns Nothing for such input.
    ''' </summary>
    Public Sub New(line As String)
        If String.IsNullOrEmpty(line) Then
            HasError = True
            SourceText = String.Empty
            Return
        End If

        SourceText = line
            Dim split = SourceText.Split(ChrW(9))
        If split.Length = 0 Then
            HasError = True
            SourceText = String.Empty
            Return
        End If

        ' Columns are positional, and a short line simply leaves the later fields unset. For
        ' example, five columns fill only the names, the document type and the issue date.
        If split.Length > 1 Then
            LastName = NormalizeName(split(0))
            FirstName = NormalizeName(split(1))
            If split.Length > 2 Then MiddleName = NormalizeName(split(2))
            If split.Length > 3 Then DocumentType = split(3)
            If split.Length > 4 Then DocumentGivenDate = ParseDate(split(4))
            If split.Length > 5 Then DocumentGivenBy = split(5)
            If split.Length > 6 Then DocumentCode = split(6)
            If split.Length > 7 Then DocumentNumber = split(7)
            If split.Length > 8 Then DocumentSeries = split(8)
            If split.Length > 9 Then Position = NormalizePosition(split(9))
            If split.Length > 10 Then Address = split(10)
            If split.Length > 11 Then DateNotification = ParseDate(split(11))
            If split.Length > 12 Then OrderDate = ParseDate(split(12))
            If split.Length > 13 Then Phone = CleanValue(split(13), New Char() {ChrW(45), ChrW(43), ChrW(40), ChrW(41)})
            If split.Length > 14 Then INN = CleanValue(split(14), Nothing)
            If split.Length > 15 Then SNILS = CleanValue(split(15), New Char() {ChrW(45)})
            ' Each doubled quote is first swapped for a temporary marker, then every remaining
            ' quote is removed, and then each marker is restored as a single quote. This unescapes
            ' the quoting used in delimited text.
            If split.Length > 16 Then BankDetails = split(16).Replace("""""", ChrW(92) & ChrW(42) & ChrW(47)).Replace("""", String.Empty).Replace(ChrW(92) & ChrW(42) & ChrW(47), """")
            ' ParseDate returns Date.MinValue for empty or invalid text, so a worker counts as
            ' fired only when the order date parsed.
            IsFired = OrderDate <> DateTime.MinValue
            IsAssemblyMember = True

            ValidateFields()
        Else
            HasError = True
        End If

    End Sub

    Public Property ID As Guid

    Public Property SourceText As String
    Public Property HasError As Boolean

    Public Overrides Function ToString() As String
        Return $"{LastName}, {FirstName}, {MiddleName}".Trim()
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty line, for a line with fewer than two columns, for one whose
    ''' first two columns are both empty, and for the row holding the column captions. Every other
    ''' line becomes a row, even an invalid one.
    ''' </summary>
    Public Shared Function Create(line As String) As DebtorImportRow
        If String.IsNullOrEmpty(line) Then Return Nothing

        Dim parts = line.Split(ChrW(9))
        If parts.Length = 0 Then
            Return Nothing
        End If

        If parts.Length < 2 Then
            Return Nothing
        End If

        If parts.Length >= 2 Then
            If String.IsNullOrEmpty(parts(0)) And String.IsNullOrEmpty(parts(1)) Then Return Nothing
        End If

        If parts(0) = "Фамилия" OrElse parts(1) = "Имя" Then Return Nothing

        Return New DebtorImportRow(line)
    End Function

    Private Function NormalizePosition(value As String) As String
        value = value.Replace(ChrW(13) & ChrW(10), String.Empty).Trim()

        value = Regex.Replace(value, "([\-]+)", "-")
        value = Regex.Replace(value, " +", " ")

        Return value
    End Function

    Private Function NormalizeName(value As String) As String
        value = value.Replace(ChrW(13) & ChrW(10), String.Empty).Trim()

        ' The pattern matches digits, any character that is not a letter, digit, underscore,
        ' whitespace or hyphen, and runs of two or more hyphens. Any match flags the row, but the
        ' name is still cleaned. For example, "Ivan--ov 2" is flagged and becomes "Ivan-ov ".
        Dim match = Regex.Match(value, "([^\D]+)|([^\w\s\-]+)|(\-{2,})")
        If match.Success Then HasError = True

        value = Regex.Replace(value, "([^\D]+)|([^\w\s\-]+)", String.Empty)

        value = Regex.Replace(value, "([\-]+)", "-")
        value = Regex.Replace(value, " +", " ")

        Return value
    End Function

    ''' <summary>
    ''' Empty text gives Date.MinValue without an error. Text that does not parse under the current
    ''' culture also gives MinValue, but sets HasError.
    ''' </summary>
    Private Function ParseDate(value As String) As Date
        If String.IsNullOrEmpty(value) Then Return Nothing

        value = value.Replace(ChrW(10), String.Empty)

        Dim result As Date = Nothing
        If Date.TryParse(value, result) Then
            Return result
        End If

        HasError = True
        Return Nothing
    End Function
    Private Function CleanValue(value As String, Optional allowedChars As Char() = Nothing) As String
        If allowedChars Is Nothing Then allowedChars = New Char() {}
        value = value.Replace(ChrW(10), String.Empty)

        If String.IsNullOrWhiteSpace(value) Then Return String.Empty

        ' Only letters outside allowedChars flag the value. Digits and punctuation always pass.
        If Not value.All(Function(c) Not Char.IsLetter(c) OrElse allowedChars.Contains(c)) Then
            HasError = True
        End If

        Return value
    End Function

    ''' <summary>
    ''' True only when both dates are present and the order precedes the notification.
    ''' ValidateFields treats that case as an error.
    ''' </summary>
    Private Function IsOrderBeforeNotification() As Boolean
        If DateNotification <> DateTime.MinValue And OrderDate <> DateTime.MinValue Then
            Return OrderDate < DateNotification
        End If
        Return False
    End Function

    Private Function PassesRule(value As Object, rule As System.Windows.Controls.ValidationRule) As Boolean
        Return rule.Validate(value, System.Globalization.CultureInfo.CurrentCulture).IsValid
    End Function

    Private Sub ValidateFields()
        ' A row already flagged while parsing skips validation. Each later stage runs only while
        ' HasError is still False.
        If HasError Then Return

        HasError = Not PassesRule(LastName, _requiredRule) OrElse Not PassesRule(LastName, _notDigitRule) OrElse Not PassesRule(LastName, _symbolsRule)
        If HasError Then Return

        HasError = Not PassesRule(FirstName, _requiredRule) OrElse Not PassesRule(FirstName, _notDigitRule) OrElse Not PassesRule(FirstName, _symbolsRule)
        If HasError Then Return

        HasError = Not PassesRule(MiddleName, _notDigitRule) OrElse Not PassesRule(MiddleName, _symbolsRule)
        If HasError Then Return

        HasError = Not PassesRule(INN, _innRule) OrElse Not PassesRule(SNILS, _snilsRule)
        If HasError Then Return

        HasError = IsOrderBeforeNotification()
        If HasError Then Return

        Dim passport As Passport = Nothing
        If Not String.IsNullOrEmpty(DocumentType) Then
            ' Document types are compared case-insensitively. The passport with the given id is
            ' excluded, so a match on it counts as no known passport.
            passport = _passports.FirstOrDefault(Function(document) document.TypeName.ToLower() = DocumentType.ToLower() AndAlso document.PassportId <> Guid.Parse("0000012C-0000-0000-0000-000000000000"))
        End If

        Dim noKnownPassport = passport Is Nothing

        ' The minimum-length digit checks for series and number apply only when the document type
        ' did not match a known passport.
        _seriesRule.Enabled = noKnownPassport
        _numberRule.Enabled = noKnownPassport

        HasError = Not PassesRule(DocumentSeries, _seriesRule) OrElse Not PassesRule(DocumentNumber, _numberRule)
        If HasError Then Return

    End Sub
End Class
End Namespace
