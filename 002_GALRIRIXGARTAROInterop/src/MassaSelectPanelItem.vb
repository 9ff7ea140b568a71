' Builds the four import panels for one manproc_id once, in the constructor. Panels returns that
' same array on every read, and SelectPanel picks the panel for a given Type.
Namespace GALRIRIX.GARTARO.Interop
Public Class MassaSelectPanelItem : Implements Economic.Import.ISelectPanelItem
    Public Property _manproc_id As Guid
    Private _panels As Economic.Import.PanelItem()

    Public Sub New(ByVal manproc_id As Guid)
        _manproc_id = manproc_id
        _panels = New Economic.Import.PanelItem() {New UCMassaObject(_manproc_id), New UCMassaNDS(_manproc_id), New UCMassaCash(_manproc_id), New UCMassaDeptorsDebt(_manproc_id)}
    End Sub

    Public ReadOnly Property Panels() As Economic.Import.PanelItem() Implements Economic.Import.ISelectPanelItem.Panels
        Get
            Return _panels
        End Get
    End Property

    Public Function SelectPanel(ByVal type As System.Type) As Economic.Import.PanelItem Implements Economic.Import.ISelectPanelItem.SelectPanel
        ' Compares Type objects by reference and returns the first match in array order, or
        ' Nothing if no panel's CurrentType is the given type.
        Return Me.Panels.FirstOrDefault(Function(p) p.CurrentType Is type)
    End Function
End Class
End Namespace
