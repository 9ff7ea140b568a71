Imports System.Xml
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Public Class UserSettingsUpdateTests

    Public Sub New()
        Settings.SettingsFileName = IO.Path.Combine(IO.Path.GetTempPath(), "gartaro-tests-" & Guid.NewGuid().ToString() & ".config")
    End Sub

    ''' <summary>
    ''' The release changes between a file's version and the program's, run the way Update runs
    ''' them: new columns into the store, then the stored file rewritten. 3.0.4 retitles and widens
    ''' the Assembly grid's Number column; the 2.x changes before the file's version are skipped.
    ''' </summary>
    <Fact>
    Public Sub SettingsFileOf302GetsTheChangesOf304()
        Dim store = UserSettings.Instance
        Try
            SaveAssemblyGrid(store, "3.0.2.0")
            Dim proc As New ProcUpdateSettings(store.FullPath)
            Dim target As New Version(3, 0, 4, 0), current As New Version(3, 0, 2, 0)
            For Each logic As BaseUpdateUserSettings In proc.GetAllUpdateLogic()
                proc.AddNewColumns(logic, target, current)
            Next
            store.Save()
            Dim doc As New XmlDocument()
            doc.Load(store.FullPath)
            For Each logic As BaseUpdateUserSettings In proc.GetAllUpdateLogic()
                proc.SetUserSettings(logic, target, current, doc)
            Next
            doc.Save(store.FullPath)

            store.Reload()
            Dim column = store.GetGridSettings(GridNames.AssemblyGridName, "", GridNames.DefaultGridSettingsName).GetColumnSettings("Number")
            Assert.Equal("Номер", column.Title)
            Assert.Equal(100, column.MinWidth)
            Assert.False(proc.CanUseUpdate(New UpdateUserSetting2711(), target, current))
        Finally
            IO.File.Delete(store.FullPath)
        End Try
    End Sub

    ''' <summary>
    ''' A file with no product info is taken as written by 1.7.4 and marked so; a program no newer
    ''' than that (the test host reports 0.0.0.0) leaves its grids as they are.
    ''' </summary>
    <Fact>
    Public Sub UpdateMarksFileWithoutVersionAndKeepsItWhenProgramIsNotNewer()
        Dim store = UserSettings.Instance
        Try
            SaveAssemblyGrid(store, Nothing)

            ProcUpdateSettings.Update()

            store.Reload()
            Assert.Equal(New Version(1, 7, 4, 0), store.GetProductInfo().Version)
            Assert.Equal("№", store.GetGridSettings(GridNames.AssemblyGridName, "", GridNames.DefaultGridSettingsName).GetColumnSettings("Number").Title)
        Finally
            IO.File.Delete(store.FullPath)
        End Try
    End Sub

    Private Shared Sub SaveAssemblyGrid(store As UserSettings, version As String)
        store.Reload()
        store.ClearSectionSettings()
        If version IsNot Nothing Then store.AddProductInfo(New ProductInfoSetting("GARTARO", version))
        Dim grid As New GridSettings(GridNames.AssemblyGridName, "", GridNames.DefaultGridSettingsName, True)
        GridHelper.MakeColumn(grid, "Number", "№", 40, True, True)
        grid.Save()
    End Sub

End Class
