''' <summary>
''' Read-only views of a bank account and of its bank. An account reaches its bank through the Bank
''' property.
''' </summary>
Public Interface IBankAccountRefItem

    ReadOnly Property name() As String
    ReadOnly Property code() As String
    ReadOnly Property Account() As String
    ReadOnly Property Bank() As IBankRefItem

End Interface

Public Interface IBankRefItem

    ReadOnly Property name() As String
    ReadOnly Property code() As String
    ReadOnly Property bik() As String
    ReadOnly Property legaladdress() As String
    ReadOnly Property phone() As String
    ReadOnly Property corr() As String
End Interface
