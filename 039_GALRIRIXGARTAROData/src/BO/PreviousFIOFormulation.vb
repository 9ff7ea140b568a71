Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Domain.Debtor

Namespace GALRIRIX.GARTARO.Data.BO.Deptor

    ''' <summary>
    ''' The wording of a debtor's former names for documents and messages, e.g. "Иванова Мария
    ''' Петровна (ранее – Петрова Мария Петровна, Сидорова Мария Петровна)". With inBrackets False
    ''' the former names follow after a comma instead of in brackets.
    ''' </summary>
    Public NotInheritable Class PreviousFIOFormulation

        ''' <summary>The former names of Deptor.previous_fio_list; an empty list when there are none.</summary>
        Public Shared Function GetPreviousFios(ByVal row As DeptorDS.DeptorRow) As List(Of DebtorFIO)
            If row.Isprevious_fio_listNull() OrElse String.IsNullOrWhiteSpace(row.previous_fio_list) Then Return New List(Of DebtorFIO)
            Return If(New JavaScriptSerializer().Deserialize(Of List(Of DebtorFIO))(row.previous_fio_list), New List(Of DebtorFIO))
        End Function

        ''' <summary>The current name with its former names; the current name alone when there are none.</summary>
        Public Shared Function GetFullFormulation(ByVal current As DebtorFIO, ByVal previous As List(Of DebtorFIO), ByVal inBrackets As Boolean) As String
            Dim ending = GetFormulationEnd(previous, inBrackets)
            If ending = String.Empty Then Return current.ToString()
            Return current.ToString() & If(inBrackets, " ", ", ") & ending
        End Function

        Public Shared Function GetFullFormulation(ByVal row As DeptorDS.DeptorRow, ByVal inBrackets As Boolean) As String
            Dim current As New DebtorFIO With {.Lastname = DBCommon.StringDBValue(row, "last_name"), .Firstname = DBCommon.StringDBValue(row, "first_name"), .Middlename = DBCommon.StringDBValue(row, "middle_name")}
            Return GetFullFormulation(current, GetPreviousFios(row), inBrackets)
        End Function

        ''' <summary>The part on the former names alone ("(ранее – ...)"); empty when there are none.</summary>
        Public Shared Function GetFormulationEnd(ByVal previous As List(Of DebtorFIO), ByVal inBrackets As Boolean) As String
            Dim names = String.Join(", ", previous.Select(Function(fio) fio.ToString()).Where(Function(name) name <> String.Empty))
            If names = String.Empty Then Return String.Empty
            Return If(inBrackets, "(ранее – " & names & ")", "ранее – " & names)
        End Function

        Public Shared Function GetFormulationEnd(ByVal row As DeptorDS.DeptorRow, ByVal inBrackets As Boolean) As String
            Return GetFormulationEnd(GetPreviousFios(row), inBrackets)
        End Function

        ''' <summary>The former names declined in the given case, after "ранее –" without brackets.</summary>
        Public Shared Function GetFormulationEndToPadezh(ByVal row As DeptorDS.DeptorRow, ByVal padezh As Padezh) As String
            Dim isFemale = Not row.IssexNull() AndAlso Not CBool(row.sex)
            Dim declined = GetPreviousFios(row).Select(Function(fio) New DebtorFIO With {.Lastname = ExclusionWordsName.GetFIOToPadezh(fio.ToString(), padezh, isFemale)})
            Return GetFormulationEnd(declined.ToList(), False)
        End Function

    End Class

End Namespace
