' Turns one tab-separated clipboard row into a registry import record. Parse screens out blank
' rows, the header row and the column-number row, and only then calls the constructor, which maps
' cells by fixed position onto the inherited properties. Dates, passport parts and decimals go
' through the private helpers. A bad date or creditor number sets HasError instead of throwing, so
' a flawed row still yields an object that the caller imports and counts. A data row needs at
' least 37 cells; cells 37 and 38 are optional.
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Domain.RegistryBuilding

Namespace App.ClipboardParsing
''' <summary>
''' Represents Real Estate from clipboard
''' </summary>
Public NotInheritable Class ClipboardImportInfo
    Inherits RegistryBuildingImportInfo

    ''' <summary>
    ''' Represents source text row
    ''' </summary>
    Public Property SourceText As String

    ''' <summary>
    ''' Holds the bShortFormat flag passed to the constructor; within this class it is only stored.
    ''' </summary>
    Private Property _isImportLiveBuilding As Boolean

    ''' <summary>
    ''' Has error
    ''' </summary>
    Public Property HasError As Boolean

#Region "Constructor"

    ''' <summary>
    ''' ClipboardImportInfo constructor
    ''' </summary>
    Public Sub New(ByVal rowText As String, ByVal bShortFormat As Boolean)
        ' Empty text gives an object with HasError set and no fields mapped; Parse returns Nothing
        ' for such text before it ever constructs.
        If String.IsNullOrEmpty(rowText) Then
            HasError = True
            Me.SourceText = String.Empty
        Else
            Me.SourceText = rowText
            Me._isImportLiveBuilding = bShortFormat
            Dim mcells() As String = Me.SourceText.Split(Chr(9))
            If mcells.Length = 0 Then
                HasError = True
                Me.SourceText = String.Empty
            ElseIf (mcells.Length < 37) Then
                ' A short row keeps SourceText, but none of its cells are mapped, so every parsed
                ' property stays at its default.
                HasError = True
            Else

                ' Cells are read by fixed position, so the column order of the copied sheet must
                ' match indexes 0 to 36 exactly; inserting a column shifts every later field.
                Me.Number = mcells(0)
                Me.TryGetValue_Date(mcells(1), Me.CreditorDateIn)
                ' A blank or whitespace-only cell leaves CreditorNumber unset; text that CLng
                ' rejects, or a value beyond the Long range, marks the row as erroneous instead of
                ' aborting the import.
                If (Not String.IsNullOrEmpty(mcells(2))) AndAlso (Not String.IsNullOrEmpty(mcells(2).Trim())) Then
                    Try
                        Me.CreditorNumber = CLng(mcells(2))
                    Catch ex As InvalidCastException
                        HasError = True
                    Catch ex As OverflowException
                        HasError = True
                    End Try
                End If
                Me.CreditorName = mcells(3)
                ' Fills PassportSeries, PassportNumber and PassportGiven from the two cells before
                ' the raw cells are joined below.
                TryGetPasport(mcells(4), mcells(5))
                ' The id is the raw series cell plus the number cell with spaces removed, e.g. "45
                ' 01" and "123 456" give "45 01123456"; when both cells are empty a new GUID is
                ' used, so each such row gets a distinct id.
                Me.CreditorPassportId = mcells(4) & mcells(5).Replace(" ", "")
                If String.IsNullOrEmpty(Me.CreditorPassportId) Then
                    Me.CreditorPassportId = Guid.NewGuid().ToString()
                End If
                Me.TryGetValue_Date(mcells(6), Me.PassportDate)
                Me.PassportCode = mcells(7)
                Me.Address = mcells(8)
                Me.PhoneNumber = mcells(9)
                Me.Email = mcells(10)
                Me.BankRequisites = mcells(11)
                Me.ClaimReasonDocumentNumber = mcells(12)
                Me.TryGetValue_Date(mcells(13), Me.ClaimReasonDocumentDate)
                Me.ClaimSumPaid = GetDecimalValue(mcells(14))
                Me.ClaimSumUnpaid = GetDecimalValue(mcells(15))
                Me.BuildingNumber = mcells(16)
                Me.BuildingSquare = mcells(17)
                Me.RoomsCount = mcells(18)
                Me.BuildingSection = mcells(19)
                Me.BuildingLevel = mcells(20)
                Me.CostDDU = GetDecimalValue(mcells(21))
                Me.TryGetValue_Date(mcells(22), Me.DateOfClaim)
                Me.ClaimSum = GetDecimalValue(mcells(23))
                Me.ClaimType = mcells(24)
                Me.BuilderPaymentData = mcells(25)
                Me.TryGetValue_Date(mcells(26), Me.ClaimCancelDate)
                Me.ClaimCancelSum = GetDecimalValue(mcells(27))
                Me.ClaimExcludedReason = mcells(28)
                Me.ClaimChangedReason = mcells(29)
                Me.ProjectName = mcells(30)
                Me.HouseNumber = mcells(31)
                Me.HousingNumber = mcells(32)
                ' Project, then " № " and house, then "-" and housing, each suffix skipped when
                ' empty; e.g. project "Sunny", house "5", housing "2" gives "Sunny № 5-2", and an
                ' empty house gives "Sunny-2".
                Me.BuildingName = Me.ProjectName + IIf(String.IsNullOrEmpty(Me.HouseNumber), "", " № " & Me.HouseNumber) + IIf(String.IsNullOrEmpty(Me.HousingNumber), "", "-" & Me.HousingNumber)
                Me.MarketPrice = GetDecimalValue(mcells(33))
                Me.TryGetValue_Date(mcells(34), Me.DateOfNotificationCreditor)
                ' Case-insensitive match against "да"; any other text, or an empty cell, gives
                ' False.
                Me.BuildingWasPassed = (Not String.IsNullOrEmpty(mcells(35))) AndAlso (mcells(35).ToLower = "да")

                Me.BuildingHasCompensation = (Not String.IsNullOrEmpty(mcells(36))) AndAlso (mcells(36).ToLower = "да")

                ' Column 37 is optional; without it AmountOfDamage keeps its default.
                If mcells.Length > 37 Then
                    Me.AmountOfDamage = GetDecimalValue(mcells(37))
                End If
                ' Co-ownership needs a 39th cell holding Latin "C", Cyrillic "С" or "ДА", compared
                ' after trimming and upper-casing; the length check short-circuits before the
                ' index is read.
                Me.IsCoOwner = mcells.Length > 38 AndAlso (Not String.IsNullOrEmpty(mcells(38))) AndAlso (((mcells(38).Trim().ToUpper = "C") OrElse (mcells(38).Trim().ToUpper = "С")) OrElse (mcells(38).Trim().ToUpper = "ДА"))
            End If


        End If

    End Sub

    ''' <summary>
    ''' ClipboardImportInfo factory
    ''' </summary>
    Public Shared Function Parse(ByVal rowText As String, ByVal bShortFormat As Boolean) As ClipboardImportInfo
        ' Returns Nothing for any row that is not data, so the caller can count it as rejected.
        If String.IsNullOrEmpty(rowText) Then
            Return Nothing
        End If

        ' The caller splits on carriage returns only, so the LF of each CRLF would otherwise sit
        ' at the start of this row.
        rowText = rowText.Replace(vbLf, String.Empty)

        Dim mcells() As String = rowText.Split(Chr(9))
        If mcells.Length = 0 Then
            Return Nothing
        ElseIf (mcells.Length < 2) Then
            Return Nothing
        ElseIf (mcells.Length >= 2) AndAlso (String.IsNullOrEmpty(mcells(0))) And (String.IsNullOrEmpty(mcells(1))) Then
            Return Nothing
        ElseIf (mcells(0) = "№ п/п") OrElse (mcells(1) = "Дата внесения записи о кредиторе") Then
            Return Nothing
        ElseIf (mcells(1) = "2") OrElse (mcells.Length > 3 AndAlso mcells(3) = "4") Then
            Return Nothing
        Else
            Return New ClipboardImportInfo(rowText, bShortFormat)
        End If


    End Function

#End Region

#Region "ParseMethods"

    ''' <summary>
    ''' Empty text leaves target unchanged; unparseable text sets HasError and gives Date.MinValue.
    ''' Because target is ByRef, a property passed here gets the value written back after the call.
    ''' </summary>
    Private Sub TryGetValue_Date(ByVal cellText As String, ByRef target As Nullable(Of DateTime))
        If Not String.IsNullOrEmpty(cellText) Then
            Dim d As Date
            If Date.TryParse(cellText, d) Then
                target = d
            Else
                Me.HasError = True
                target = Date.MinValue

            End If
        End If
    End Sub

    ''' <summary>
    ''' Try get info about passport
    ''' </summary>
    Private Sub TryGetPasport(ByVal seriesText As String, ByVal numberText As String)

        ' The series must be four digits with at most one space in the middle, e.g. "45 01"
        ' becomes "4501"; other text leaves PassportSeries empty and goes to PassportGiven.
        If ((String.IsNullOrEmpty(seriesText)) AndAlso (String.IsNullOrEmpty(numberText))) Then
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(seriesText) Then
            seriesText = seriesText.Trim()
            'Parse passportSeries
            Dim pattern As New System.Text.RegularExpressions.Regex("^\d{2}\s?\d{2}$")
            Me.PassportSeries = pattern.Match(seriesText).Value.Replace(" ", "")
            If String.IsNullOrEmpty(Me.PassportSeries) Then
                Me.PassportGiven = seriesText
            End If
        End If

        If Not String.IsNullOrEmpty(numberText) Then
            numberText = numberText.Trim()
            'Parse passportNumber
            Dim pattern As New System.Text.RegularExpressions.Regex("^\d{6}$")
            ' The number must be exactly six digits. If it is not, PassportGiven gets the number
            ' text, prefixed by the series text when the series did not parse; e.g. series "abc"
            ' and number "x1" give "abcx1".
            Me.PassportNumber = pattern.Match(numberText).Value
            If String.IsNullOrEmpty(Me.PassportNumber) Then
                If String.IsNullOrEmpty(Me.PassportSeries) Then
                    Me.PassportGiven = seriesText & numberText
                Else
                    Me.PassportGiven = numberText
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Get values decimal value
    ''' </summary>
    Private Function GetDecimalValue(ByVal cellText As String) As Decimal
        Dim dbl As Decimal
        ' Parses with the current culture; empty or invalid text becomes 0 and, unlike a bad date,
        ' does not set HasError.
        If Decimal.TryParse(cellText, dbl) Then
            Return dbl
        Else
            Return 0
        End If
    End Function

#End Region

End Class
End Namespace
