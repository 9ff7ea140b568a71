' Builds SQL filter parameters and WHERE text from named custom DB filters, can merge a second
' filter into the first, and lets the user confirm a filter that has field conditions through a
' template dialog.
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.Filters.Dialogs
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class CustomFilterParams
    Inherits BaseFilterParams

    Public Sub New(filter As NamedCustomDBFilter, Optional wherePrefix As String = " WHERE ")
        MyBase.New(filter, wherePrefix)
    End Sub

    ''' <summary>
    ''' The extra filter is built with an empty prefix so its text carries no WHERE of its own. Its
    ''' parameters are appended after the main filter's, and its condition is joined to the main
    ''' WHERE text with AND.
    ''' </summary>
    Public Sub New(filter As NamedCustomDBFilter, extraFilter As NamedCustomDBFilter, Optional wherePrefix As String = " WHERE ")
        MyBase.New(filter, wherePrefix)
        If extraFilter IsNot Nothing Then
            Dim extraParams As New BaseFilterParams(extraFilter, String.Empty)
            FilterParams.AddRange(extraParams.FilterParams)
            If Not String.IsNullOrEmpty(extraParams.FilterWhere) Then
                If String.IsNullOrEmpty(FilterWhere) Then
                    ' When the main filter has no condition, wherePrefix is used
                    ' to introduce the extra condition.
                    FilterWhere = String.Format("{0}{1}", wherePrefix, extraParams.FilterWhere)
                Else
                    FilterWhere = String.Format("{0} AND {1}", FilterWhere, extraParams.FilterWhere)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the user cancels the dialog. A filter with no field filters skips
    ''' the dialog and counts as confirmed.
    ''' </summary>
    Public Shared Function ConfirmFilterDialog(filter As NamedCustomDBFilter, state As GartaroState) As Boolean
        If filter.FieldFilters.Count > 0 Then
            Dim args As New FilterTemplateDialogArguments(filter, New FO.GARTARODataMap())
            Using dialog As New FilterTemplateDialog(args) With {.Icon = state.MainForm.Icon}
                If dialog.ShowDialog(state.MainForm) = DialogResult.Cancel Then
                    Return False
                End If
            End Using
        End If
        Return True
    End Function
End Class
End Namespace
