' Runs the settlements editor the way Program.Main starts it: settings read from
' AppSettings.SettingsFileName, the connection kept open in Program._dbConnection, and MainForm
' shown. Tests that overwrite the settings file rely on _kept, taken when the instance is built,
' so Dispose can restore or delete the file and close the form and connection. Execute talks to
' the server on its own connections, apart from the program's, so a test can create, inspect and
' drop a scratch database.
Imports App.Errors

''' <summary>
''' Редактор справочника так, как его запускает Program.Main: база из файла настроек программы,
''' поиск кнопкой фильтра главного окна.
''' </summary>
Public Class SettlementsEditorTests
    Implements IDisposable

    Private ReadOnly _file As String = AppSettings.SettingsFileName
    ''' <summary>
    ''' Nothing means the file did not exist before, and Dispose then deletes the copy a test wrote.
    ''' </summary>
    Private ReadOnly _kept As String = If(IO.File.Exists(AppSettings.SettingsFileName), IO.File.ReadAllText(AppSettings.SettingsFileName), Nothing)
    Private _form As MainForm

    ' Как Program.Main: настройки прочитаны, соединение открыто, главное окно показано.
    Private Function Start() As MainForm
        AppSettings.Instance.LoadWindowState()
        ' Any connection left by an earlier Start is closed before a new one opens with the
        ' freshly read connection string.
        Program.CloseDatabaseConnection()
        Program._dbConnection = New Npgsql.NpgsqlConnection(AppSettings.Instance.ConnectionString)
        Program._dbConnection.Open()
        _form = New MainForm()
        _form.Show()
        Return _form
    End Function

    ''' <summary>
    ''' Fills the main window's filters, clicks apply, and returns the grid caption that reports how
    ''' many records were found.
    ''' </summary>
    Private Shared Function Search(ByVal form As MainForm, ByVal name As String, ByVal index As String) As String
        form.txtFilterName.Text = name
        form.txtFilterIndex.Text = index
        form.btnFilterApply.PerformClick()
        Return form.ctlGrid.CaptionText
    End Function

    Private Shared Function Execute(ByVal database As String, ByVal sql As String, Optional ByVal name As String = "") As Object
        ' Pooling is off, so disposing the connection really ends the session instead of leaving
        ' it idle on the scratch database.
        Using conn As New Npgsql.NpgsqlConnection("Host=localhost;Port=5432;Username=gartaro;Password=gartaro;Pooling=false;Database=" & database)
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand(sql, conn)
                ' The name parameter is added even when the SQL does not use it.
                cmd.Parameters.AddWithValue("name", name)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _form IsNot Nothing Then _form.Dispose()
        If _kept Is Nothing Then IO.File.Delete(_file) Else IO.File.WriteAllText(_file, _kept)
        Program.CloseDatabaseConnection()
    End Sub

    ' С PGDBName другой базы редактор пишет и находит населенные пункты той базы.
    <Fact>
    Public Sub EditorWorksOnTheDatabaseTheSettingsName()
        Dim scratch = "gartaro_settlements_" & Guid.NewGuid().ToString("N")
        Dim name = "Другая" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up parent folders from the test binaries until it reaches the one holding the
        ' settlements script.
        While Not IO.Directory.Exists(IO.Path.Combine(root, "009_AppErrors"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        ' CREATE DATABASE takes no parameters, so the name is concatenated; it is a prefix plus
        ' hex digits only.
        Execute("gartaro", "CREATE DATABASE " & scratch)
        Try
            Execute(scratch, IO.File.ReadAllText(IO.Path.Combine(root, "009_AppErrors", "sql", "settlements.sql")))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_file))
            ' The settings file names only the server and the scratch database, and Start reads
            ' the connection string from it.
            IO.File.WriteAllText(_file, "<settings><PGDBServer>localhost</PGDBServer><PGDBName>" & scratch & "</PGDBName></settings>")
            Dim form = Start()
            ' Как SettlementForm сохраняет новый пункт.
            Dim ds As New Directory()
            Dim dr As Directory.SettlementRow = ds.Settlements.NewSettlementsRow()
            dr("name") = name
            dr.region_id = 18
            dr.subregion_id = 0
            ds.Settlements.AddSettlementsRow(dr)
            SettlementRepository.InsertSettlement(ds)

            Assert.Equal("Найдено записей: 1", Search(form, name, ""))
            ' Counting directly in the scratch database shows the row went there rather than into
            ' the default one.
            Assert.Equal(1L, CLng(Execute(scratch, "SELECT count(*) FROM Settlements WHERE name = @name", name)))
        Finally
            ' The program's connection is closed first; WITH (FORCE) ends any sessions still open
            ' so the drop succeeds.
            Program.CloseDatabaseConnection()
            Execute("gartaro", "DROP DATABASE IF EXISTS " & scratch & " WITH (FORCE)")
        End Try
    End Sub

    ' Поиск по индексу, которого нет: найдено 0, без окна ошибки.
    <Fact>
    Public Sub SearchThatFindsNothingShowsZero()
        Dim form = Start()
        Assert.Equal("Найдено записей: 0", Search(form, "", "000001"))
        ' With no rows found, nothing can be selected, so the edit button stays disabled.
        Assert.False(form.btnEdit.Enabled)
    End Sub

    ' Правка пункта, которого нет в базе: после окна ошибки форма закрывается сама, а не остается
    ' открытой с пустыми полями.
    <Fact>
    Public Sub EditingAMissingSettlementClosesAfterTheError()
        Start()
        Dim leftOpen = False
        Dim ticks = 0
        ' Every 100 ms the timer closes any ErrorForm so the dialog can go on. After 30 ticks,
        ' about three seconds, it flags a still visible form and closes it, so ShowDialog always
        ' returns.
        Using frm As New SettlementForm(2147483000L), timer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ticks += 1
                                       For Each shown In System.Windows.Forms.Application.OpenForms.OfType(Of ErrorForm)().ToList()
                                           shown.Close()
                                       Next
                                       If ticks = 30 AndAlso frm.Visible Then
                                           leftOpen = True
                                           frm.Close()
                                       End If
                                   End Sub
            timer.Start()
            frm.ShowDialog()
        End Using
        Assert.False(leftOpen)
    End Sub

End Class
