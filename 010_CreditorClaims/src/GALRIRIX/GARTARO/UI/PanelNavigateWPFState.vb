Namespace GALRIRIX.GARTARO.UI
Public Class PanelNavigateWPFState
    Public Property ListSections As List(Of GARTAROSection)
    ''' <summary>
    ''' Copies the array into a new list, so later changes to the array leave ListSections
    ''' unchanged.
    ''' </summary>
    Public Sub New(sections As GARTAROSection())
        
        ' ToList throws ArgumentNullException when sections is Nothing.
        ListSections = sections.ToList
    End Sub
    Public Sub Refresh()
        ' _listSections is the auto-property's backing field, so sections refresh in ListSections
        ' order.
        For Each section In _listSections
            section.Refresh()
        Next
    End Sub
End Class
End Namespace
