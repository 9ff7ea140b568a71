Namespace Interop.Instruction
''' <summary>
''' Builds the addresses of the online instructions: the start screens give it the edition, the
''' version and the licence token it passes along.
''' </summary>
Public Class InstructionUrlHelper

    Public Shared Property Edition As String
    Public Shared Property Version As String
    Public Shared Property Token As String

    ''' <summary>The address of the instruction article id on the help site, with the edition, version and token that are known.</summary>
    Public Shared Function GetUrl(ByVal id As Integer) As String
        Dim url As String = "https://help.example/gartaro.php?id=" & id
        If Not String.IsNullOrEmpty(Edition) Then url &= "&edition=" & Uri.EscapeDataString(Edition)
        If Not String.IsNullOrEmpty(Version) Then url &= "&version=" & Uri.EscapeDataString(Version)
        If Not String.IsNullOrEmpty(Token) Then url &= "&token=" & Uri.EscapeDataString(Token)
        Return url
    End Function

End Class

''' <summary>
''' The articles of the help site that the forms open. The menu's OpenInstructionUrlNN name the
''' numbers of the user guide, mail order, subordinates and club chat; the rest are numbered on.
''' </summary>
Public Enum InstructionUrlIds
    UserGuide = 21
    OrderMail = 23
    SubOrdered = 24
    ClubChatAuOpen = 25
    ClubChatAuVideo = 26
    AccountSummary = 29
    Bankrotech
    FormMoveManagerProcedureRIToRD
    ItemList
    ManagerProcedureContinueInfoHistory
    MassRepayment
    PageProfileSign
    ProbiliSubscription
    Requirement
    RsitLoginPopup
    Vitrina
End Enum
End Namespace
