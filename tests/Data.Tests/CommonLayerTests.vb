Imports System.Threading
Imports GALRIRIX.Common.Sys
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

' The procedure names, the progress form and the archive packing as their callers use them.
Public Class CommonLayerTests

    ' CreditorClaimForm3: "Обязательство возникло в ходе" the past or the current procedure, in the genitive.
    <Fact>
    Public Sub ClaimProcedureLabelNamesThePastAndCurrentProcedure()
        Dim ri = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI)
        Assert.Equal("реструктуризации долгов гражданина", StringUtils.GetTextToPadezh(DBCommon.GetPastProcedureName(ri), Padezh.Rod))
        Assert.Equal("реализации имущества гражданина", StringUtils.GetTextToPadezh(DBCommon.GetCurrentProcedureName(ri), Padezh.Rod))
        Assert.Equal("наблюдение", DBCommon.GetPastProcedureName(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy)))
    End Sub

    ' ContactImportFrom1C: the worker is started, the form waits and closes itself at the end.
    <Fact>
    Public Sub ProgressFormClosesWhenTheProcessCompletes()
        Dim process As New ThreadProc()
        process.CurrentThread = New Thread(Sub()
                                               Thread.Sleep(300)
                                               process.ProcArgs.Message = "Готово"
                                               process.ProcArgs.State = State.Completed
                                           End Sub)
        Using form As New FormProgress("Импорт", process)
            process.Start()
            Assert.Equal(DialogResult.OK, form.ShowDialog())
        End Using
        Assert.Equal(State.Completed, process.ProcArgs.State)
    End Sub

    ' 007's import can't be cancelled: closing the form leaves it running, CloseAwaiting.
    <Fact>
    Public Sub ClosingProgressOfAProcessThatCantBeCancelledLeavesItRunning()
        Dim process As New ThreadProc()
        process.ProcArgs.CanCanceled = False
        process.CurrentThread = New Thread(Sub() Thread.Sleep(2000))
        Using form As New FormProgress("Импорт", process)
            AddHandler form.Shown, Sub() form.Close()
            process.Start()
            form.ShowDialog()
        End Using
        Assert.Equal(State.CloseAwaiting, process.ProcArgs.State)
    End Sub

    <Fact>
    Public Sub ArchivedDocumentIsExtractedAsItWas()
        Dim content = Text.Encoding.UTF8.GetBytes("<html>Отчёт</html>")
        Dim packed = ZippedData.Compress(content)
        Assert.NotEqual(content, packed)
        Assert.Equal(content, ZippedData.Extract(packed))
    End Sub

End Class
