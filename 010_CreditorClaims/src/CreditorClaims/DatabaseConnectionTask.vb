' Every 20 seconds, checks that the database file behind a remote Firebird connection still
' exists. If the file is gone, it clears the shared connection and asks the user whether to carry
' on or close the application.
Imports GALRIRIX.GARTARO.Data
Imports log4net
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports System.Windows.Forms

Namespace CreditorClaims
''' <summary>
''' Процедура проверки существования БД
''' </summary>
Public Class DatabaseConnectionTask
    Inherits BackgroundTask

    Public Sub New()
        ' Twenty seconds pass between checks. The first scheduler tick runs the check at once,
        ' because the base class starts the last run time a year back.
        Me._intervalSeconds = 20
    End Sub

#Region "Methods"

    Protected Overrides Sub DoWork()
        Dim _connectionType As DB.DBConnectionType = DB.GetConnectionType(DB.g_Connection)
        If _connectionType = DB.DBConnectionType.FirebirdRemote Then
            If Not File.Exists(Settings.Instance.AConnectedDBPath) Then
                DB.g_Connection = Nothing
                ' The application exits only when OkCancel returns False. Otherwise the shared
                ' connection stays cleared and the check repeats 20 seconds later.
                If Not Alert.OkCancel(Nothing, "Не найден файл базы данных:" & vbCrLf & Settings.Instance.AConnectedDBPath & vbCrLf & vbCrLf & "Если используется разделяемый файл базы данных, расположенный на сервере, проверьте соединение." & vbCrLf & "Нажмите ОК для продолжения, либо Отменить для завершения работы.") Then
                    Application.Exit()
                End If
            End If
        End If
    End Sub

#End Region
End Class
End Namespace
