''' <summary>
''' The queues of the current (post-petition) claims, as bits of a claim's state
''' (StringUtils.GetItemBitState tests a claim against one of them).
''' </summary>
<Flags()> _
Public Enum QueueRegistryCur
    FirstCurr = 1
    SecondCurr = 2
    ThirdCurr = 4
    FourthCurr = 8
    FifthCurr = 16
End Enum
