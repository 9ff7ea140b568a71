Namespace CreditorClaims
''' <summary>The queues of the current claims (CreditorClaim._queue).</summary>
Public Enum Queue As Byte
    _1priority = 11
    _2priority = 12
    _3priority = 13
    _4priority = 14
    _5priority = 15
End Enum
End Namespace
