' Carries one parsed license answer for a registrar and links further answers through
' NextResponse, forming a singly linked chain that LoadLicenseResponses walks from the head. Dates
' default to LicenseInfo.EmptyDate, except InitDate, which starts as today.
Namespace CreditorClaims

  Friend Class LicenseResponse

    Friend LevelCode As Integer = 0
    Friend SlotNumber As Integer = 0
    Friend RegistrarName As String = String.Empty
    Friend InitDate As DateTime = DateTime.Today
    Friend KeyDate As DateTime = LicenseInfo.EmptyDate
    Friend MaxDeptors As Integer = 0
    Friend TerminalCount As Integer = 0
    Friend DeveloperPackage As String = String.Empty
    Friend NextResponse As LicenseResponse = Nothing
    Friend SupportKeyDate As DateTime = LicenseInfo.EmptyDate
    Friend ContractNumber As String = String.Empty

    Public ReadOnly Property ResponseCount() As Integer
      Get
        ' Counts this node as 1 and then follows NextResponse, so a chain of three answers returns
        ' 3; the value sizes the result array in LoadLicenseResponses.
        Dim count As Integer = 1
        Dim response As LicenseResponse = Me
        While response.NextResponse IsNot Nothing
          response = response.NextResponse
          count += 1
        End While
        Return count
      End Get
    End Property
  End Class

End Namespace
