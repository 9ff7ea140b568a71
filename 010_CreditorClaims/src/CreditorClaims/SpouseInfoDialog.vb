Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Debtor

Namespace CreditorClaims
''' <summary>
''' Picks one of the spouses entered on the procedure's debtor (Deptor.json) for a document;
''' Spouse is the one chosen, Nothing when the debtor has none or none is chosen.
''' </summary>
Public Class SpouseInfoDialog
    Inherits Form

    Public Property Spouse As Spouse
    Private ReadOnly lstSpouses As New ListBox() With {.Dock = DockStyle.Fill}

    Public Sub New(manProcId As Guid)
        Dim debtors = DeptorBO.GetByManprocId(manProcId)
        If debtors.Deptor.Count > 0 AndAlso Not debtors.Deptor(0).IsjsonNull AndAlso Not String.IsNullOrEmpty(debtors.Deptor(0).json) Then
            Dim model = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(debtors.Deptor(0).json)
            For Each item In model.spouses
                lstSpouses.Items.Add(item)
            Next
        End If
        AddHandler lstSpouses.Format, Sub(sender, e) e.Value = SpouseFormatter.FullName(CType(e.ListItem, Spouse))
        Dim btnOk As New Button() With {.Text = "OK"}
        AddHandler btnOk.Click, Sub()
                                    Spouse = TryCast(lstSpouses.SelectedItem, Spouse)
                                    DialogResult = DialogResult.OK
                                End Sub
        DialogLayout.AddButtons(Me, btnOk, lstSpouses)
        Text = "Супруг(а) должника"
        ClientSize = New Size(400, 240)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
