Namespace GALRIRIX.GARTARO.Domain.Debtor

    ''' <summary>
    ''' What the documents, messages and web forms are told of a debtor (DeptorBO.GetDebtorInfo);
    ''' the forms read it as JSON, so the members carry the names the texts use.
    ''' </summary>
    Public Class DebtorData

        Public Class DebtorFullInfo
            Public Property полноеИмя As String
            ''' <summary>The full name in the genitive.</summary>
            Public Property полноеИмяРодПадеж As String
            Public Property сокрИмя As String
            ''' <summary>The short name in the genitive (StringUtils.GetTextToPadezh).</summary>
            Public Property FullNameGenetive As String
            Public Property инн As String
            Public Property кпп As String
            Public Property огрн As String
            Public Property снилс As String
            Public Property адрес As String
            Public Property почтовыйАдрес As String
            Public Property рукПолноеИмя As String
            Public Property рукСокрИмя As String
            Public Property категория As String
            Public Property гражданин As Boolean
        End Class

    End Class

    ''' <summary>The debtor's names and numbers that a meeting's notice carries (DeptorBO.GetShortDebtorInfo).</summary>
    Public Class DebtorInfo
        Public Property ShortName As String
        Public Property INN As String
        Public Property OGRN As String
        Public Property SNILS As String
    End Class

End Namespace
