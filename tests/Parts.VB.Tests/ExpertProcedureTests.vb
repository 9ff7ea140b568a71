' Round-trips expert data through zip archives. A generated ManagerProcedure is saved with
' SaveZipped and read back with LoadZipped. A Storage archive written by one instance is then read
' by a second one, keeping a Cyrillic entry name and throwing ApplicationException for an absent
' entry.
Imports System.IO
Imports GALRIRIX.SROExpert.Client
Imports Xunit

Public Class ExpertProcedureTests

    <Fact>
    Public Sub A_procedure_saved_for_the_expert_loads_back_from_its_archive()
        Dim proc As ManagerProcedure = New EtalonDataGenerator().GenBase()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zip")

        proc.SaveZipped(file)
        Dim loaded As ManagerProcedure = ManagerProcedure.LoadZipped(file)

        Assert.Equal(proc.type, loaded.type)
        Assert.Equal(proc.deptor.Fullname, loaded.deptor.Fullname)
        Assert.Equal(proc.plannedDeals.Count, loaded.plannedDeals.Count)
    End Sub

    <Fact>
    Public Sub Storage_keeps_cyrillic_entry_names_and_refuses_a_missing_entry()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zip")
        Dim attached As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(attached, "отчёт")
        Dim store As New Storage(file)
        store.Add("Отчёт.txt", attached)
        store.SaveData()

        Dim copy As String = Path.GetTempFileName()
        ' A second Storage over the same path proves the entry was written to disk by SaveData and
        ' does not just live in memory.
        Dim reader As New Storage(file)
        reader.SaveEntityToFile("Отчёт.txt", copy)
        Assert.Equal("отчёт", System.IO.File.ReadAllText(copy))
        Assert.Throws(Of ApplicationException)(Sub() reader.SaveEntityToFile("нет.txt", copy))
    End Sub
End Class
