''' <summary>
''' Date helpers of the planned fee and cost calculations: the earlier and the later of two dates.
''' </summary>
Public NotInheritable Class PlannedManagerFeeCalculator

    Public Shared Function EarlierDate(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return If(date1 < date2, date1, date2)
    End Function

    Public Shared Function LaterDate(ByVal date1 As Date, ByVal date2 As Date) As Date
        Return If(date1 > date2, date1, date2)
    End Function

End Class
