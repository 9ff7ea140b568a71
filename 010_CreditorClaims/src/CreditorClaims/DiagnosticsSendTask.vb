' Sends one diagnostic package on a background thread. DoWork only starts the worker; the worker
' handler checks the access link, runs the diagnostic collector next to the executable and waits
' for it, then uploads the zip from the temp folder with the current manager's name attached. The
' task is one-shot, so the scheduler drops it after its first run and each send needs a new
' instance.
Imports log4net
Imports System.IO
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Support
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Windows.Forms

Namespace CreditorClaims
''' <summary>
'''   Отправка диагностики
''' </summary>
Public Class DiagnosticsSendTask
    Inherits BackgroundTask

   ''' <summary>
   ''' Логгер для записи отладочных сообщений
   ''' </summary>
   Private ReadOnly _logger As ILog = LogManager.GetLogger([GetType]())

   Private ReadOnly _itemChanged As String = String.Empty

    Public Sub New(itemChanged As String)

      ' Setting the interval to -1 makes TaskScheduler remove this instance after the first TryRun
      ' that fires.
      DisableRepeat()
        _itemChanged = itemChanged
    End Sub


   ''' <summary>
   ''' Выполняет работу задачи
   ''' </summary>
   Protected Overrides Sub DoWork()
      ' Returns at once, because the upload runs in DoWorkSendDiagnostic. StartWorker does nothing
      ' if the worker is already busy.
      StartWorker()
   End Sub


#Region "Worker"

    ''' <summary>
    ''' Builds "last first middle" from the manager row and leaves any missing part empty: last "A",
    ''' first "B" and no middle give "A B ". It uses the current manager id, else the last saved
    ''' one. With neither it returns the unknown-user text, and with no row an empty string. Any
    ''' exception is logged and also yields the unknown-user text.
    ''' </summary>
    Private Function GetUserName() As String
        Try
            Dim managerId As Guid = GartaroState.Manager_ID

            If Guid.Empty = managerId Then
                managerId = Settings.Instance.ALastManager
            End If

            If Guid.Empty = managerId Then
                Return "Неизвестно"
            End If

            Dim mds As ManagerDS = ManagerBO.GetById(managerId)


            If mds.Manager.Count = 0 Then
                Return String.Empty
            End If

            Dim row As ManagerDS.ManagerRow = mds.Manager(0)

            If row Is Nothing Then
                Return String.Empty
            End If

            Dim firstName As String = String.Empty
            Dim middleName As String = String.Empty
            Dim lastName As String = String.Empty
            If Not row.IsfirstnameNull Then
                firstName = row.firstname
            End If

            If Not row.IsmiddlenameNull Then
                middleName = row.middlename
            End If

            If Not row.IslastnameNull Then
                lastName = row.lastname
            End If
            Return String.Format("{0} {1} {2}", lastName, firstName, middleName)
        Catch ex As Exception
            _logger.Error(ex)
        End Try

      Return "Неизвестно"
   End Function

   ''' <summary>
   ''' Отправляет диагностику
   ''' </summary>
   Private Sub DoWorkSendDiagnostic(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
      Try
         _logger.Debug("Начало отправки диагностики!")
         ' When the access check fails, the run ends here with only a debug note.
         If Not Settings.VerifyingAccessLink("") Then
            _logger.Debug("Отправка диагностики прервана. Нет соединение с интернетом.")
            Return
         End If

         Dim startInfoPath As String = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "UserInfo.exe")

         If Not File.Exists(startInfoPath) Then
            _logger.ErrorFormat("Файл {0} (файл запуска диагностики) не найден", startInfoPath)
            Return
         End If

         Using Proc As New Process()
         Proc.StartInfo.FileName = startInfoPath
         Proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
         Proc.Start()

         ' WaitForExit blocks the worker thread, not the UI, until the collector finishes. The zip
         ' check below therefore runs only after the collector has exited.
         Proc.WaitForExit()
         End Using

         DiagnosticAPI.URLToUploadDiagnostic = Settings.Instance.ALinkToDiagnostic

            ' Настраиваем параметры передачи диагностики            
            If String.IsNullOrEmpty(DiagnosticAPI.URLToUploadDiagnostic) Then
                ' A missing URL is only logged; the send below still goes ahead.
                _logger.Error("Не указан url для передачи диагностики")
            End If
            Dim info As New DiagnosticExtraInfo(GetUserName(), "GARTARO", Settings.Instance.PRODUCT_VERSION_FULL)

            ' архив с диагностикой, который был собран выше по коду
            Dim zipPath As String = Path.Combine(Path.GetTempPath(), "diagnostic.zip")
            ' Without the zip nothing is sent, and the Finally block still logs the end.
            If Not File.Exists(zipPath) Then
                _logger.Error($"Файл {zipPath} (архив диагностики) не найден")
                Return
            End If
            info.Files.Add(zipPath)

            ' Отправляем диагностику
            DiagnosticAPI.Send(info)

        Catch exception As Exception
            _logger.Error(exception)
      Finally
            _logger.Debug("Конец отправки диагностики!")
        End Try

        End Sub
#End Region

End Class
End Namespace
