Namespace Interop.Instruction
''' <summary>
''' Builds the addresses of the online instructions: the start screens give it the edition, the
''' version and the licence token it passes along.
''' </summary>
Public Class InstructionUrlHelper

    Public Shared Property Edition As String
    Public Shared Property Version As String
    Public Shared Property Token As String

End Class
End Namespace
