Imports System.Text.RegularExpressions

Namespace GALRIRIX.GARTARO.Common.Validation

    ''' <summary>
    ''' The program's checks of input fields: GALRIRIX.Common's ValidationContext (the rounds, the
    ''' marking, the common checks) with the checks of dates, sums and ids the program's forms add.
    ''' The message of a failed check also goes on the form's ToolTip when one is given.
    ''' </summary>
    Public Class ValidationContext
        Inherits Global.GALRIRIX.Common.ValidationContext

        Private ReadOnly _toolTip As ToolTip
        ' The controls whose tooltip holds an error of this context; the others' tooltips are cleared.
        Private ReadOnly _tipped As New HashSet(Of Control)

        Public Sub New()
        End Sub

        Public Sub New(ByVal toolTip As ToolTip)
            _toolTip = toolTip
        End Sub

        Private Sub Check(ByVal control As Control, ByVal isError As Boolean, ByVal message As String)
            ValidateIf(control, isError, message)
            If _toolTip Is Nothing OrElse _tipped.Contains(control) Then Return
            If isError AndAlso control.Enabled Then _tipped.Add(control)
            _toolTip.SetToolTip(control, If(_tipped.Contains(control), message, ""))
        End Sub

        Private Shared Function IsEmptyText(ByVal text As String) As Boolean
            Return If(text, "").Replace(".", "").Replace("_", "").Replace(",", "").Replace("-", "").Trim() = ""
        End Function

        ''' <summary>The field holds a date (dd.MM.yyyy); an empty field passes only with canBeEmpty.</summary>
        Public Shared Function DateIsValid(ByVal control As Control, Optional ByVal canBeEmpty As Boolean = True) As Boolean
            If IsEmptyText(control.Text) Then Return canBeEmpty
            Return Util.ParseDate(control.Text) <> Util.MinDate
        End Function

        Public Shared Function CurrencyIsValid(ByVal control As Control) As Boolean
            Return Global.GALRIRIX.Common.StringUtil.IsCurrency(control.Text)
        End Function

        Public Overloads Sub ValidateDate(ByVal control As Control, ByVal canBeEmpty As Boolean)
            Check(control, Not DateIsValid(control, canBeEmpty), "Введённое значение не является датой")
        End Sub

        Public Overloads Sub ValidateCurrency(ByVal control As Control, ByVal min As Double)
            ValidateCurrency(control, min, Double.MaxValue)
        End Sub

        ''' <summary>The date of the field is not later than maxDate.</summary>
        Public Sub ValidateDateMax(ByVal control As Control, ByVal maxDate As DateTime, ByVal message As String)
            If Not DateIsValid(control) OrElse IsEmptyText(control.Text) Then Return
            Check(control, Util.ParseDate(control.Text) > maxDate, message)
        End Sub

        ''' <summary>The date of the first field is not later than that of the second.</summary>
        Public Sub ValidateDateRangeGT(ByVal control As Control, ByVal laterControl As Control, ByVal message As String)
            If IsEmptyText(control.Text) OrElse IsEmptyText(laterControl.Text) OrElse Not DateIsValid(control) OrElse Not DateIsValid(laterControl) Then Return
            Check(control, Util.ParseDate(control.Text) > Util.ParseDate(laterControl.Text), message)
        End Sub

        ''' <summary>The date of the first field is not later than that of the second; each field gets its own message.</summary>
        Public Sub ValidateDateRangeGT(ByVal control As Control, ByVal laterControl As Control, ByVal message As String, ByVal laterMessage As String)
            ValidateDateRangeGT(control, laterControl, message)
            If IsEmptyText(control.Text) OrElse IsEmptyText(laterControl.Text) OrElse Not DateIsValid(control) OrElse Not DateIsValid(laterControl) Then Return
            Check(laterControl, Util.ParseDate(control.Text) > Util.ParseDate(laterControl.Text), laterMessage)
        End Sub

        ''' <summary>The time (HH:mm) of the first field is not later than that of the second; each field gets its own message.</summary>
        Public Sub ValidateTimeRange(ByVal control As Control, ByVal laterControl As Control, ByVal message As String, ByVal laterMessage As String)
            Dim begin, [end] As DateTime
            If Not DateTime.TryParseExact(control.Text, "HH:mm", Nothing, Globalization.DateTimeStyles.None, begin) OrElse
               Not DateTime.TryParseExact(laterControl.Text, "HH:mm", Nothing, Globalization.DateTimeStyles.None, [end]) Then Return
            Check(control, begin > [end], message)
            Check(laterControl, begin > [end], laterMessage)
        End Sub

        ''' <summary>
        ''' The field is filled (unless canBeEmpty) and holds at most maxLength characters (-1: any
        ''' number). True when it holds a value, so that the checks of the value may follow.
        ''' </summary>
        Public Overloads Function ValidateRequired(ByVal control As Control, ByVal maxLength As Integer, Optional ByVal canBeEmpty As Boolean = False) As Boolean
            Dim isEmpty = IsEmptyText(control.Text)
            If Not canBeEmpty Then Check(control, isEmpty, "Поле должно быть заполнено")
            If maxLength >= 0 Then Check(control, control.Text.Length > maxLength, String.Format("Длина значения не должна превышать {0} символов", maxLength))
            Return Not isEmpty
        End Function

        ''' <summary>The field's value is filled; True when it is.</summary>
        Public Overloads Function ValidateRequired(ByVal control As Control, ByVal value As String) As Boolean
            Check(control, IsEmptyText(value), "Поле должно быть заполнено")
            Return Not IsEmptyText(value)
        End Function

        ''' <summary>The field holds letters, spaces and hyphens only (a name); True when it does.</summary>
        Public Function ValidateStringOnly(ByVal control As Control) As Boolean
            Dim isError = Not Regex.IsMatch(control.Text, "^[\p{L}\s\-]*$")
            Check(control, isError, "Допускаются только буквы")
            Return Not isError
        End Function

        ''' <summary>True when a value of the list is chosen.</summary>
        Public Function ValidateListControlSelection(ByVal control As ListControl) As Boolean
            Check(control, control.SelectedIndex < 0, "Выберите значение из списка")
            Return control.SelectedIndex >= 0
        End Function

        Public Sub ValidatePercent(ByVal control As Control)
            ValidateDouble(control, 0, 100)
        End Sub

        Public Sub ValidateEmail(ByVal control As Control)
            If IsEmptyText(control.Text) Then Return
            Check(control, Not Regex.IsMatch(control.Text.Trim(), "^[^@\s]+@[^@\s]+\.[^@\s]+$"), "Введённое значение не является адресом электронной почты")
        End Sub

        Public Sub ValidateCellPhone(ByVal control As Control)
            If IsEmptyText(control.Text) Then Return
            Dim digits = Regex.Replace(control.Text, "\D", "")
            Check(control, digits.Length <> 11 OrElse Not (digits.StartsWith("7") OrElse digits.StartsWith("8")), "Введённое значение не является номером мобильного телефона")
        End Sub

        Public Overloads Sub ValidateSNILS(ByVal control As Control)
            Dim digits As String = Nothing
            Check(control, Not IsEmptyText(control.Text) AndAlso Not ValidateSNILS(control.Text, digits), "Неверный СНИЛС")
        End Sub

        ''' <summary>
        ''' The SNILS is 11 digits whose last two are the check number of the first nine (weights 9
        ''' to 1, sum mod 101, 100 as 00). digits gets the 11 digits without separators.
        ''' </summary>
        Public Overloads Shared Function ValidateSNILS(ByVal snils As String, ByRef digits As String) As Boolean
            digits = Regex.Replace(If(snils, ""), "\D", "")
            If digits.Length <> 11 Then Return False
            Dim sum = 0
            For i = 0 To 8
                sum += CInt(digits(i).ToString()) * (9 - i)
            Next
            Dim control = If(sum < 100, sum, If(sum = 100 OrElse sum = 101, 0, sum Mod 101 Mod 100))
            Return control = CInt(digits.Substring(9))
        End Function

    End Class

End Namespace
