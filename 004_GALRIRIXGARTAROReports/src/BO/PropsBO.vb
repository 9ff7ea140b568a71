' Looks up rows of a props table by a linear scan and returns the first match or Nothing. A row
' can be matched by the lower-cased first dot-separated segment of its dataname, by its param_id,
' or by a dataname pattern built from a name's numeric tail.
Imports GALRIRIX.GARTARO.Data
Imports System.Text.RegularExpressions

Namespace BO

Public Class PropsBO
    Protected Shared SepChar as Char() = {"."}


    Public Shared Function FindPropsRow(ByVal propstable As InternalDS.PropsDataTable, _
      ByVal name As String) As InternalDS.PropsRow

        For Each row As InternalDS.PropsRow In propstable.Rows
            ' Only dataname is lower-cased here, so name must already be lower case to match; a
            ' dataname without dots is compared whole.
            If row.dataname.Split(SepChar)(0).ToLower = name Then
                Return row
            End If
        Next
        Return Nothing

    End Function
    Public Shared Function FindPropsRow(ByVal propstable As InternalDS.PropsDataTable, _
        ByVal param_id As Guid) As InternalDS.PropsRow

        For Each row As InternalDS.PropsRow In propstable.Rows
            If row.param_id = param_id Then
                Return row
            End If
        Next
        Return Nothing

    End Function

    Public Shared Function FindPropsRowWithIntTail(ByVal propstable As InternalDS.PropsDataTable, _
        ByVal name As String, ByVal subname As String, ByVal type As String) As InternalDS.PropsRow

        'if subname end with number
        Dim onames As String() = name.Split(SepChar)
        Dim subnum As String = onames(onames.Length - 1)
        ' For name "x.3" the tail parses to 3 and subnum becomes ".3"; a non-numeric tail such as
        ' "x.y" leaves subnum empty.
        Try
            Dim num As Integer = Integer.Parse(subnum)
            subnum = "." + num.ToString
        Catch ex As System.FormatException
            subnum = ""
        End Try

        For Each row As InternalDS.PropsRow In propstable.Rows
            ' With subname "abc" and subnum ".3" the pattern is abc\.3(?!\d), which matches
            ' "t.abc.3" but not "t.abc.31". With no numeric tail, the escaped subname may match
            ' anywhere in the lower-cased dataname, so subname must be lower case.
            If row.dataname.Split(SepChar)(0).ToLower = type _
                AndAlso Regex.IsMatch(row.dataname.ToLower, Regex.Escape(subname + subnum) + If(subnum = "", "", "(?!\d)")) Then
                Return row
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Uses the same scan as the Guid overload of FindPropsRow but reports only whether such a row
    ''' exists.
    ''' </summary>
    Public Shared Function IsParamID(ByVal table As InternalDS.PropsDataTable, ByVal param_id As Guid) As Boolean
        For Each row As InternalDS.PropsRow In table.Rows
            If row.param_id = param_id Then Return True
        Next
        Return False

    End Function
End Class

End Namespace
