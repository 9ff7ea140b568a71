''' <summary>
''' Checks the text of form controls against format, checksum and range rules, and records failures
''' in one validator object. Each Validate method treats empty text as valid unless noted and ends
''' in MarkInvalid or MarkValid. MarkInvalid lists the control, tints it with ErrorColor and sets
''' its tooltip, and Validated is True only while that list is empty. Nothing ever removes a control
''' from the list, so each validation pass needs a fresh validator. Its constructor clears the
''' shared ToolTip.
''' </summary>
Module InputValidation
    Public Class ControlValidator
        ''' <summary>
        ''' Holds every control marked invalid, duplicates included. The list only grows.
        ''' </summary>
        Protected InvalidControls As New ArrayList
        Protected ToolTip As ToolTip
        Protected ErrorColor As Color
        Public Shared Function GetErrorColor() As Color
            Dim result As Color = Color.FromKnownColor(KnownColor.Window)
            ' CInt widens before adding, because a sum of Byte values overflows past 255. A light
            ' window colour (sum above 382.5) keeps red and scales green and blue down, so white
            ' 255,255,255 becomes 255,221,196.
            If CInt(result.R) + result.G + result.B > (255 * 3) / 2 Then
                Return Color.FromArgb(result.R, CInt(result.G * 0.867), CInt(result.B * 0.77))
            Else
                ' On a dark window, red is raised by 100 and capped at 255, so 30,30,30 becomes
                ' 130,30,30.
                Dim rr As Integer = result.R + 100
                If rr > 255 Then rr = 255
                Return Color.FromArgb(rr, result.G, result.B)
            End If
        End Function
        Sub New(ByVal tt As ToolTip)
            ToolTip = tt
            ' Clears tooltip texts left from earlier passes, since MarkValid never resets a
            ' tooltip.
            ToolTip.RemoveAll()
            ErrorColor = GetErrorColor()
        End Sub

        Sub MarkInvalid(ByVal ctl As Control, ByVal message As String)
            ' The control is added even if it is already listed, so the count can exceed the
            ' number of distinct invalid controls.
            InvalidControls.Add(ctl)
            ApplyBackColor(ctl, False)
            ToolTip.SetToolTip(ctl, message)
        End Sub
        Sub MarkValid(ByVal ctl As Control)
            ' A control already marked invalid keeps its error colour and tooltip. A later passing
            ' check does not clear them.
            If InvalidControls.IndexOf(ctl) = -1 Then
                ApplyBackColor(ctl)
            End If
        End Sub

        ''' <summary>
        ''' Turns False at the first failure and stays False for the life of this validator.
        ''' </summary>
        ReadOnly Property Validated() As Boolean
            Get
                Return InvalidControls.Count = 0
            End Get
        End Property

        Private Sub ApplyBackColor(ByVal ctl As Control, Optional ByVal okValidated As Boolean = True)
            ' Disabled controls and read-only text boxes always get the Control colour, whatever
            ' the result.
            If Not ctl.Enabled OrElse (TypeOf ctl Is TextBox AndAlso CType(ctl, TextBox).ReadOnly) Then
                ctl.BackColor = Color.FromKnownColor(KnownColor.Control)
                Exit Sub
            End If
            Dim okColor As Color = Color.FromKnownColor(KnownColor.Window)
            ' Matches the exact runtime type name, so a subclass with any other name keeps its
            ' colour.
            Select Case ctl.GetType.Name
                Case "TextBox", "ComboBox", "LookupComboBox"
                    ctl.BackColor = IIf(okValidated, okColor, ErrorColor)
            End Select
        End Sub

        ''' <summary>
        ''' Passing True for okInvalid marks the control invalid. For example, SetValidity(box,
        ''' total &lt; 0, msg) marks the box only when total is negative.
        ''' </summary>
        Overloads Sub SetValidity(ByVal ctl As Control, ByVal okInvalid As Boolean, ByVal message As String)
            If okInvalid Then
                MarkInvalid(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidateMinLength(ByVal ctl As Control, Optional ByVal minWidth As Integer = -1)
            ' Unlike the other checks, whitespace-only text counts as empty and fails. The length
            ' test uses the untrimmed text, so with minWidth 3 the text " ab" passes and "ab"
            ' fails.
            If Trim(ctl.Text) = String.Empty Then
                MarkInvalid(ctl, "")
            ElseIf minWidth > 0 AndAlso ctl.Text.Length < minWidth Then
                MarkInvalid(ctl, "Значение слишком мало — минимум " & CStr(minWidth) & " символов")
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidatePattern(ByVal ctl As Control, ByVal pattern As String, ByVal message As String)
            ' Only an exactly empty string skips the check. The pattern may match anywhere in the
            ' text unless it is anchored.
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If
            Dim ex As New Text.RegularExpressions.Regex(pattern)
            If ex.IsMatch(ctl.Text) Then
                MarkValid(ctl)
            Else
                MarkInvalid(ctl, message)
            End If
        End Sub

        Overloads Sub ValidateIntRange(ByVal ctl As Control, Optional ByVal minvalue As Integer = Integer.MinValue, Optional ByVal maxvalue As Integer = Integer.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If

            Dim value As Integer
            Try
                ' Text such as 12,5 or 99999999999 makes Integer.Parse throw, and the control is
                ' marked invalid with no message.
                value = Integer.Parse(ctl.Text)
            Catch ex As Exception
                MarkInvalid(ctl, "")
                Exit Sub
            End Try

            ' A bound left at the type's extreme value means no limit and is never checked. The
            ' message names only the bounds given: with minvalue 1 alone, the text 0 gets the
            ' minimum message showing 1.
            If (minvalue <> Integer.MinValue AndAlso value < minvalue) OrElse (maxvalue <> Integer.MaxValue AndAlso value > maxvalue) Then
                Dim message As String = String.Empty
                If minvalue <> Integer.MinValue AndAlso _
                   maxvalue <> Integer.MaxValue Then
                    message = "Значение должно быть в диапазоне: " & minvalue & " .. " & maxvalue
                ElseIf minvalue <> Integer.MinValue Then
                    message = "Неверное значение. Минимальное значение: " & _
                        minvalue
                ElseIf maxvalue <> Integer.MaxValue Then
                    message = "Неверное значение. Максимальное значение: " & _
                        maxvalue
                End If
                MarkInvalid(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidateDecimalRange(ByVal ctl As Control, Optional ByVal minvalue As Decimal = Decimal.MinValue, Optional ByVal maxvalue As Decimal = Decimal.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            ElseIf Not IsNumeric(ctl.Text) Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            Dim value As Decimal
            Try
                value = Decimal.Parse(ctl.Text)
            Catch ex As Exception
                MarkInvalid(ctl, "")
                Exit Sub
            End Try

            If (minvalue <> Decimal.MinValue AndAlso value < minvalue) OrElse (maxvalue <> Decimal.MaxValue AndAlso value > maxvalue) Then
                Dim message As String = String.Empty
                If minvalue <> Decimal.MinValue AndAlso _
                   maxvalue <> Decimal.MaxValue Then
                    message = "Значение поля должно быть между " & minvalue & " .. " & maxvalue
                ElseIf minvalue <> Decimal.MinValue Then
                    message = "Слишком маленькое значение. Значение должно быть больше или равно " & _
                        minvalue
                ElseIf maxvalue <> Decimal.MaxValue Then
                    message = "Слишком большое значение. Значение должно быть меньше или равно " & _
                        maxvalue
                End If
                MarkInvalid(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        ''' <summary>
        ''' Follows the same rules as ValidateDecimalRange, but parses and compares as Double.
        ''' </summary>
        Overloads Sub ValidateDoubleRange(ByVal ctl As Control, Optional ByVal minvalue As Double = Double.MinValue, Optional ByVal maxvalue As Double = Double.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            ElseIf Not IsNumeric(ctl.Text) Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If

            Dim value As Double
            Try
                value = Double.Parse(ctl.Text)
            Catch ex As Exception
                MarkInvalid(ctl, "")
                Exit Sub
            End Try

            If (minvalue <> Double.MinValue AndAlso value < minvalue) OrElse (maxvalue <> Double.MaxValue AndAlso value > maxvalue) Then
                Dim message As String = String.Empty
                If minvalue <> Double.MinValue AndAlso _
                   maxvalue <> Double.MaxValue Then
                    message = "Значение поля должно быть между " & minvalue & " .. " & maxvalue
                ElseIf minvalue <> Double.MinValue Then
                    message = "Слишком маленькое значение. Значение должно быть больше или равно " & _
                        minvalue
                ElseIf maxvalue <> Double.MaxValue Then
                    message = "Слишком большое значение. Значение должно быть меньше или равно " & _
                        maxvalue
                End If
                MarkInvalid(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidatePercent(ByVal ctl As Control)
            ' Accepts 1 to 4 digits, then an optional comma with 1 or 2 decimals, then an optional
            ' percent sign. So 12,5% passes, while 12.5 and 12,345 fail.
            ValidatePattern(ctl, "^\d{1,4}(\,\d{1,2})?\%?$", "Введенное число не является процентом")
        End Sub

        Overloads Sub ValidateMoney(ByVal ctl As Control, Optional ByVal minvalue As Double = Double.MinValue, Optional ByVal maxvalue As Double = Double.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            ElseIf Not IsNumeric(ctl.Text) Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            Dim value As Double
            Dim v As Decimal, chk As Decimal
            Try
                ' The Currency style lets a currency symbol and group separators through.
                value = Double.Parse(ctl.Text, Globalization.NumberStyles.Currency)
            Catch ex As Exception
                MarkInvalid(ctl, "")
                Exit Sub
            End Try
            ' Values whose magnitude exceeds 999999999999,99 fail here, before conversion to
            ' Decimal.
            If Math.Abs(value) > 999999999999.99 Then
                MarkInvalid(ctl, "")
                Exit Sub
            Else
                v = value
            End If
            ' chk is the fractional part, and any third decimal leaves a remainder after scaling
            ' by 100. For 12,345, chk*100 is 34,5, leaving 0,5, so it fails. For 12,34 the
            ' remainder is 0, so it passes.
            chk = Math.Abs(v) - CDec(Math.Floor(CDbl(Math.Abs(v))))
            If chk * 100 - Math.Floor(chk * 100) > 0 Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            ' Bounds are compared against the Double value, and the messages format them with
            ' Program.FormatCurrency.
            If (minvalue <> Double.MinValue AndAlso value < minvalue) OrElse (maxvalue <> Double.MaxValue AndAlso value > maxvalue) Then
                Dim message As String = String.Empty
                If minvalue <> Double.MinValue AndAlso maxvalue <> Double.MaxValue Then
                    message = "Значение поля должно быть между " & Program.FormatCurrency(minvalue) & " .. " & Program.FormatCurrency(maxvalue)
                ElseIf minvalue <> Double.MinValue Then
                    message = "Слишком маленькое значение. Значение должно быть больше или равно " & _
                        (Program.FormatCurrency(minvalue))
                ElseIf maxvalue <> Double.MaxValue Then
                    message = "Слишком большое значение. Значение должно быть меньше или равно " & _
                        (Program.FormatCurrency(maxvalue))
                End If
                MarkInvalid(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidateDate(ByVal ctl As Control)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If
            Dim isvalid As Boolean = False
            Try
                ' Only FormatException is caught. An impossible day such as 31.02.2024 also raises
                ' it, so it fails.
                Date.ParseExact(ctl.Text, _
                    "dd.MM.yyyy", System.Threading.Thread.CurrentThread.CurrentCulture)
                isvalid = True
            Catch ex As FormatException
            End Try
            If Not isvalid Then
                Try
                    ' Falls back to a two-digit year, so 05.03.24 passes.
                    Date.ParseExact(ctl.Text, _
                        "dd.MM.yy", System.Threading.Thread.CurrentThread.CurrentCulture)
                    isvalid = True
                Catch ex As FormatException
                End Try
            End If

            If isvalid Then
                MarkValid(ctl)
            Else
                MarkInvalid(ctl, "")
            End If
        End Sub

        Overloads Sub ValidateDateRange(ByVal ctlBeginDt As Control, ByVal ctlEndDt As Control)
            ' Only ever marks failures. When both texts parse and the begin date is on or after
            ' the end date (equal dates included), both controls are marked. Otherwise neither is
            ' touched, so each date needs its own check too.
            If ctlBeginDt.Text <> String.Empty AndAlso ctlEndDt.Text <> String.Empty AndAlso IsDate(ctlBeginDt.Text) AndAlso IsDate(ctlEndDt.Text) Then
                If Date.Parse(ctlBeginDt.Text) >= Date.Parse(ctlEndDt.Text) Then
                    MarkInvalid(ctlBeginDt, "")
                    MarkInvalid(ctlEndDt, "")
                End If
            End If
        End Sub

        Overloads Sub ValidateTime(ByVal ctl As Control)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            ElseIf Not IsDate(ctl.Text) Then
                MarkInvalid(ctl, _
                    "Неправильный формат времени — используйте формат " & _
                    (Now.ToShortTimeString) & " (" & _
                    Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern & _
                    ")")
            Else
                MarkValid(ctl)
            End If
        End Sub

        Overloads Sub ValidatePhone(ByVal ctl As Control)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If
            ' The pattern is not anchored, so any text containing a group like 123-4567 passes,
            ' with an optional area part before it.
            Dim ex As New Text.RegularExpressions.Regex("((\(\d{3}\) ?)|(\d{3}-))?\d{3}-\d{4}")
            If ex.IsMatch(ctl.Text) Then
                MarkValid(ctl)
            Else
                MarkInvalid(ctl, "")
            End If
        End Sub

        ''' <summary>
        ''' Lists the tree when nothing is selected or the selected node has no Tag. It sets no
        ''' colour or tooltip and never marks the tree valid.
        ''' </summary>
        Overloads Sub ValidateTreeSelection(ByVal ctl As TreeView)
            Dim tn As TreeNode = ctl.SelectedNode
            If IsNothing(tn) Then
                InvalidControls.Add(ctl)
            ElseIf IsNothing(tn.Tag) Then
                InvalidControls.Add(ctl)
            End If
        End Sub

        Overloads Sub ValidateTaxId(ByVal ctl As Control)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If

            ' Accepts 10 digits, F followed by 10 digits, or 12 digits. The F is stripped before
            ' the checksum.
            Dim ex As New Text.RegularExpressions.Regex("(^\d{10}$)|(^F\d{10}$)|(^\d{12}$)")
            If Not ex.IsMatch(ctl.Text) Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            Dim checkSum, i(), j() As Integer, nds As String
            nds = ctl.Text
            If nds.StartsWith("F") Then nds = Mid(nds, 2)

            If Len(nds) = 10 Then
                ' For 10 digits, the weighted sum of the first nine must reduce to the last digit.
                ' For 123456789 the sum is 279, and 279 mod 11 is 4, so 1234567894 passes.
                i = New Integer() {2, 4, 10, 3, 5, 9, 4, 6, 8}
                checkSum = 0
                For k As Integer = 1 To 9
                    checkSum += CInt(Mid(nds, k, 1)) * i(k - 1)
                Next
                ' The second Mod turns a remainder of 10 into 0.
                checkSum = checkSum Mod 11 Mod 10
                If checkSum.ToString <> Right(nds, 1) Then
                    MarkInvalid(ctl, "")
                    Exit Sub
                End If
            ElseIf Len(nds) = 12 Then
                ' For 12 digits, two checks run. The first ten digits with these weights must give
                ' the eleventh, then the first eleven with the longer table must give the twelfth.
                j = New Integer() {7, 2, 4, 10, 3, 5, 9, 4, 6, 8}
                checkSum = 0
                For k As Integer = 1 To 10
                    checkSum += CInt(Mid(nds, k, 1)) * j(k - 1)
                Next
                checkSum = checkSum Mod 11 Mod 10
                If checkSum.ToString <> Mid(nds, 11, 1) Then
                    MarkInvalid(ctl, "")
                    Exit Sub
                End If
                j = New Integer() {3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8}
                checkSum = 0
                For k As Integer = 1 To 11
                    checkSum += CInt(Mid(nds, k, 1)) * j(k - 1)
                Next
                checkSum = checkSum Mod 11 Mod 10
                If checkSum.ToString <> Right(nds, 1) Then
                    MarkInvalid(ctl, "")
                    Exit Sub
                End If
            End If
            MarkValid(ctl)
        End Sub

        Overloads Sub ValidateRegistrationNumber(ByVal ctl As Control)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Exit Sub
            End If
            Dim number As Long
            Dim ex As New Text.RegularExpressions.Regex("^\d{13}$")
            If Not ex.IsMatch(ctl.Text) Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            Dim ogrn As String, ch As Integer
            ogrn = ctl.Text
            ' The first twelve digits need a Long, since they can exceed Integer. Their remainder
            ' mod 11, then mod 10, must equal the thirteenth digit: 1000000000000 passes because
            ' 100000000000 mod 11 is 10, which becomes 0.
            number = CLng(Left(ogrn, 12))
            ch = CInt(number Mod 11)
            ch = ch Mod 10
            If CInt(Right(ogrn, 1)) <> ch Then
                MarkInvalid(ctl, "")
                Exit Sub
            End If
            MarkValid(ctl)
        End Sub

        Overloads Sub ValidatePostalCode(ByVal ctl As Control)
            ' This check and the ones below are fixed-length all-digit patterns anchored at both
            ' ends, six digits in this case.
            ValidatePattern(ctl, "^\d{6}$", "Введенное значение не является почтовым индексом")
        End Sub

        Overloads Sub ValidateBankAccount(ByVal ctl As Control)
            ValidatePattern(ctl, "^\d{20}$", "Введенное значение не является номером банковского счета")
        End Sub

        Overloads Sub ValidatePassportSeries(ByVal ctl As Control)
            ValidatePattern(ctl, "^\d{4}$", "Введенное значение не является серией паспорта — используйте формат 1234")
        End Sub

        Overloads Sub ValidatePassportNumber(ByVal ctl As Control)
            ValidatePattern(ctl, "^\d{6}$", "Введенное значение не является номером паспорта — используйте формат 123456")
        End Sub

    End Class
End Module
