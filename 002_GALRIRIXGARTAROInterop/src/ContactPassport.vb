' Exposes passport data held in a contact row. Series and number have their own columns, but the
' issue date and the issuer are both folded into the single passport_given text. Both setters
' append to that text, so the final string depends on the order in which DateOfIssuance and
' WhoIssued are set.
Namespace GALRIRIX.GARTARO.Interop
Public Class ContactPassport : implements Economic.Subjects.INaturalPersonPassportInfo
    Private _row As GARTARO.Data.ContactDS.ContactRow
    Public Sub new(ByVal contact As GARTARO.Data.ContactDS.ContactRow)
        _row = contact
    End Sub

    Public Property DateOfIssuance() As Nullable(Of Date) Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.DateOfIssuance
        Get
            Return nothing
        End Get
        Set(ByVal value As Date?)
            ' Date.MinValue counts as no date and is skipped. Any other date is prepended in the
            ' current culture's short date format, and since the getter returns Nothing, the date
            ' can only be seen inside passport_given.
            If value.HasValue AndAlso value.Value > Date.MinValue Then
                _row.passport_given = value.Value.ToShortDateString + " " + _row.passport_given
                _row.passport_given=_row.passport_given.trim
            End If
        End Set
    End Property

    Public Property Number() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.Number
        Get
            Return _row.passport_number
        End Get
        Set(ByVal value As String)
            _row.passport_number = value
        End Set
    End Property

    Public Property Series() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.Series
        Get
            Return _row.passport_series 
        End Get
        Set(ByVal value As String)
            _row.passport_series  = value
        End Set
    End Property

    Public Property WhoIssued() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.WhoIssued
        Get
            Return _row.passport_given
        End Get
        Set(ByVal value As String)
            ' Appends rather than replaces. With passport_given empty, setting "X" and then a date
            ' gives "<date> X", and setting WhoIssued twice keeps both values.
            _row.passport_given = (_row.passport_given +" "+value).Trim
        End Set
    End Property
End Class
End Namespace
