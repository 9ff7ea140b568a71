Imports System.Collections.Generic
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Задача по освобождению закрытых форм
''' </summary>
Public Class OpenFormsTrackerTask
    Inherits BackgroundTask


   ''' <summary>
   ''' Список ссылок на диалоги
   ''' </summary>
   Private Shared _list As New List(Of WeakReference)()

   ''' <summary>
   ''' Конструктор
   ''' </summary>
   Public Sub New()
      ' An interval of 0 means this task runs on every tick.
      _intervalSeconds = 0
      _verboseLogging = False
   End Sub

   ''' <summary>
   ''' Выполняет работу задачи
   ''' </summary>
   Protected Overrides Sub DoWork()
      For Each openForm As Form In Application.OpenForms
         If CancellationPending Then Exit Sub
         ' Each form is handled only once, the first time it is seen open.
         If Not WeakReferences.Instance.Contains(openForm) Then
            WeakReferences.Instance.Add(openForm)
            Execute(openForm)
         End If
      Next
   End Sub


   ''' <summary>
   ''' Освобождает закрытые формы и запоминает ссылку на новую форму
   ''' </summary>
   Private Shared Sub Execute(newForm As Form)

      ' The sweep runs only when a new form appears, not on every tick.
      CloseFreeForm()

      'Для добавленной ссылки делаем пометку, чтобы мы освободили ее, когда она не будет нужна
      _list.Add(New WeakReference(newForm))
   End Sub


   ''' <summary>
   ''' Освобождает неиспользуемые формы
   ''' Используется, чтобы не нагружать оперативную память
   ''' </summary>
   Private Shared Sub CloseFreeForm()
      Dim listCount As Integer = _list.Count
      Dim i As Integer = 0
      ' Limited by the count at the start. The check against the current count ends the loop once
      ' dead entries have made the list shorter.
      While i <= listCount
         Dim dlg As System.Windows.Forms.Form

         If i >= _list.Count Then
            Exit While
         End If
         Dim weakref As WeakReference = _list(i)
         If Not weakref.IsAlive Then
            _list.Remove(weakref)
            Continue While
         Else
            dlg = DirectCast(weakref.Target, Form)

            ' A form that is still alive but missing from OpenForms has been closed, so it is
            ' disposed. Its entry stays until the form is collected.
            If Application.OpenForms.Cast(Of Form)().LongCount(Function(e) e.Equals(dlg)) = 0 Then
               dlg.Dispose()
            End If
         End If
         i += 1
      End While
   End Sub


End Class

End Namespace
