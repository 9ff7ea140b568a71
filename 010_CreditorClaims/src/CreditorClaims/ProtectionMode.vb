Namespace CreditorClaims

  ''' <summary>What the licence lets the program do (LicenseInfo.ProtectionMode).</summary>
  Public Enum ProtectionMode
    Normal
    Trial
  End Enum

End Namespace
