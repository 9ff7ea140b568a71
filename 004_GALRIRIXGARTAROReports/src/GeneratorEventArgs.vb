''' <summary>Raised when a generator starts: the number of steps it will report.</summary>
Public Class DocumentGeneratorInitEventArgs
    Inherits EventArgs

    Public ReadOnly Count As Integer

    Public Sub New(ByVal count As Integer)
        Me.Count = count
    End Sub
End Class

''' <summary>Raised for a template parameter that no generator branch knows: its datasource.dataname.</summary>
Public Class ParameterNotFoundEventArgs
    Inherits EventArgs

    Public ReadOnly Name As String

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class
