' Exception thrown when a required field is empty. Only the three-argument constructor records
' which field it was, so the other two leave NameRequiredField as Nothing.
Namespace FromExcel.Inventory

Public Class EmptyRequiredFieldException : Inherits Exception

    Private m_NameRequiredField As String

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    ''' <summary>
    ''' OSLineParser uses this form when an item's name cell is blank.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal RequiredField As String)
        Me.New(message, innerException)
        m_NameRequiredField = RequiredField
    End Sub

    Public ReadOnly Property NameRequiredField() As String
        Get
            Return m_NameRequiredField
        End Get
    End Property

End Class
End Namespace
