' Combines the form's Queue and Part fields into one CreditorQueue value, reading each multi-part
' queue's parts as consecutive values that start at its first part.
Namespace CreditorClaims
    Partial Public Class CreditorClaimForm2

        ''' <summary>The queue and part of the claim (Queue, Part 1 to 4) as one CreditorQueue; -1 for none.</summary>
        Private ReadOnly Property CurrentQueue As CreditorQueue
            Get
                Dim firstPart As CreditorQueue
                ' Single-part queues return at once and ignore Part, so a bad Part is rejected
                ' only for the five multi-part queues.
                Select Case Queue
                    Case 1 : Return CreditorQueue.Queue1
                    Case 2 : Return CreditorQueue.Queue2
                    Case 41 : Return CreditorQueue.Queue41
                    Case 42 : Return CreditorQueue.Queue42
                    Case 12 : Return CreditorQueue.Queue12
                    Case 13 : Return CreditorQueue.Queue13
                    Case 3 : firstPart = CreditorQueue.Queue3_1
                    Case 43 : firstPart = CreditorQueue.Queue43_1
                    Case 44 : firstPart = CreditorQueue.Queue44_1
                    Case 50 : firstPart = CreditorQueue.Queue50_1
                    Case 10 : firstPart = CreditorQueue.Queue10_1
                    Case Else : Return CType(-1, CreditorQueue)
                End Select
                If Part < 1 OrElse Part > 4 Then Return CType(-1, CreditorQueue)
                ' The offset is counted from the first part. For example, Queue 3 with Part 2
                ' gives the value one above Queue3_1.
                Return CType(firstPart + Part - 1, CreditorQueue)
            End Get
        End Property

    End Class
End Namespace
