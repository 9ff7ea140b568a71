' Orders creditor claim history rows for sorting by three ascending keys: number_line first, then
' date_paid, then _claim_no. A null value in any key counts as the lowest value (-1 or
' DateTime.MinValue), so rows missing it come first within their group.
Option Strict On

Imports GALRIRIX.GARTARO.Data

Public Class HistoryComparer
    Implements IComparer(Of CreditorRegistryDS.CreditorClaimHistoryRow)

#Region "IComparer<T> Members"

    Public Function Compare(ByVal x As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimHistoryRow, ByVal y As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As Integer Implements System.Collections.Generic.IComparer(Of GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimHistoryRow).Compare
        'parent
        Dim pcx As Long = -1
        If Not x.Isnumber_lineNull Then pcx = x.number_line

        Dim pcy As Long = -1
        If Not y.Isnumber_lineNull Then pcy = y.number_line

        If pcx = pcy Then
            'sort ascending
            Dim xdate As DateTime = DateTime.MinValue
            If Not x.Isdate_paidNull Then xdate = x.date_paid

            Dim ydate As DateTime = DateTime.MinValue
            If Not y.Isdate_paidNull Then ydate = y.date_paid

            If DateTime.Compare(xdate, ydate) = 0 Then
                'child
                Dim pcx1 As Long = -1
                If Not x.Is_claim_noNull Then pcx1 = x._claim_no

                Dim pcy1 As Long = -1
                If Not y.Is_claim_noNull Then pcy1 = y._claim_no

                Return pcx1.CompareTo(pcy1)
            Else
                Return DateTime.Compare(xdate, ydate)
            End If

        Else
            ' The line number decides first, so dates and claim numbers only order rows that share
            ' a line.
            Return pcx.CompareTo(pcy)
        End If
    End Function

#End Region
End Class
