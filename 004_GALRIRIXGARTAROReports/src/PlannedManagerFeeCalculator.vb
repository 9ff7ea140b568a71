''' <summary>
''' Date helpers of the planned fee and cost calculations: the earlier and the later of two dates.
''' </summary>
Public NotInheritable Class PlannedManagerFeeCalculator

    Public Shared Function AMIN1(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return If(date1 < date2, date1, date2)
    End Function

    Public Shared Function AMAX1(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return If(date1 > date2, date1, date2)
    End Function

End Class
