' Holds a debtor's identifying data as plain String properties plus one Boolean flag, with no
' logic, validation or parsing of its own.
Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The debtor as a bankruptcy-register message names it (PropsBridge.GetModelDebtor).</summary>
    Public Class Debtor
        Public Property Ogrn As String
        Public Property Inn As String
        Public Property Snils As String
        Public Property Address As String
        Public Property IsAddressFact As Boolean
        Public Property Title As String
        Public Property TitleRodPadezh As String
        Public Property PreviousNames As String
        ''' <summary>
        ''' Kept as a String, so this class checks and enforces no date format.
        ''' </summary>
        Public Property BirthDate As String
        Public Property BirthPlace As String
    End Class
End Namespace
