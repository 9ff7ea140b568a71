Namespace Client
''' <summary>The program's My.Computer under the name the clipboard importers use.</summary>
Public Module MyComputer2
    Public ReadOnly Property Computer As New Microsoft.VisualBasic.Devices.Computer()
End Module
End Namespace
