Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The representatives tab of the procedure properties: the participants and representatives
''' registered for the procedure (AssemblyRepresentative), with their status, party and document.
''' </summary>
Public Class ListRepresentation
    Inherits UserControl

    Private ReadOnly _list As New ListView() With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = True}

    Public Sub New()
        _list.Columns.Add("Представитель", 200)
        _list.Columns.Add("Статус", 220)
        _list.Columns.Add("Кого представляет", 180)
        _list.Columns.Add("Документ", 150)
        Controls.Add(_list)
    End Sub

    ''' <summary>Shows the representatives of the procedure; none for a procedure not yet saved (Guid.Empty).</summary>
    Public Sub Init(manProcId As Guid)
        _list.Items.Clear()
        If manProcId = Guid.Empty Then Return
        For Each row As AssemblyRepresentativeDS.AssemblyRepresentativeRow In AssemblyRepresentativeBO.GetForProcedure(manProcId).AssemblyRepresentative
            Dim status = If(row.IsNull("status"), String.Empty, AssemblyRepresentativeBO.GetTextStatus(CType(CInt(row("status")), StatusRepr), DBCommon.StringDBValue(row, "custom_status")))
            _list.Items.Add(New ListViewItem({DBCommon.StringDBValue(row, "name"), status, DBCommon.StringDBValue(row, "party_name"), DBCommon.StringDBValue(row, "document")}))
        Next
    End Sub
End Class
End Namespace
