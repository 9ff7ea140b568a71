Imports System.Threading

Namespace GALRIRIX.Common.Sys

    ''' <summary>Where a background process stands (several names for one state).</summary>
    Public Enum State
        None = 0
        Ready = None
        Loading = 1
        Started = 2
        Running = Started
        InProc = Started
        InProgress = Started
        ' Started and waiting for its end behind a progress form.
        Sheduled = Started
        Stopped = 3
        Finished = Stopped
        Finish = Finished
        Completed = Stopped
        Complete = Completed
        Complite = Completed
        Complited = Completed
        Successful = Completed
        Ok = Completed
        Canceled = 6
        Cancelled = Canceled
        Cancel = Canceled
        [Error] = 7
        Err = [Error]
        Exception = [Error]
        Failed = [Error]
        Broken = [Error]
        ' The progress form was closed after the process ended with an error.
        Closed = 8
        ' The progress form was closed while the process, which can't be cancelled, still runs.
        CloseAwaiting = 9
    End Enum

    ''' <summary>
    ''' The progress of a background process, shared with the form that shows it: each change of a
    ''' value raises Change (a form's handler runs on the form's thread). With UseAutoInc each new
    ''' Message moves Position one step; with UseReversInc the steps turn back at Count and at 0 (a
    ''' process of unknown length).
    ''' </summary>
    Public Class ThreadProcEventArgs
        Inherits EventArgs

        Public Event Change(ByVal sender As Object, ByVal e As ThreadProcEventArgs)

        Private _state As State = State.None
        Private _position As Integer
        Private _count As Integer
        Private _message As String = String.Empty
        Private _procStep As Integer
        Private _canCanceled As Boolean = True
        Private _step As Integer = 1

        Public Property UseAutoInc As Boolean
        Public Property UseReversInc As Boolean

        Private Sub OnChange()
            If ChangeEvent Is Nothing Then Return
            For Each handler As ChangeEventHandler In ChangeEvent.GetInvocationList()
                ' A form's handler draws on the form's thread: a change made on the worker reaches it
                ' there, in order, with the values as they are now.
                Dim owner = TryCast(handler.Target, Control)
                If owner IsNot Nothing AndAlso owner.InvokeRequired Then
                    Dim values = DirectCast(MemberwiseClone(), ThreadProcEventArgs)
                    owner.BeginInvoke(handler, values, values)
                Else
                    handler(Me, Me)
                End If
            Next
        End Sub

        Public Property State As State
            Get
                Return _state
            End Get
            Set(ByVal value As State)
                _state = value
                OnChange()
            End Set
        End Property

        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(ByVal value As Integer)
                _position = value
                OnChange()
            End Set
        End Property

        Public Property Count As Integer
            Get
                Return _count
            End Get
            Set(ByVal value As Integer)
                _count = value
                OnChange()
            End Set
        End Property

        Public Property Message As String
            Get
                Return _message
            End Get
            Set(ByVal value As String)
                _message = value
                If UseAutoInc Then
                    If UseReversInc AndAlso (_position + _step > _count OrElse _position + _step < 0) Then _step = -_step
                    _position = Math.Max(0, Math.Min(_count, _position + _step))
                End If
                OnChange()
            End Set
        End Property

        Public Property ProcStep As Integer
            Get
                Return _procStep
            End Get
            Set(ByVal value As Integer)
                _procStep = value
                OnChange()
            End Set
        End Property

        Public Property CanCanceled As Boolean
            Get
                Return _canCanceled
            End Get
            Set(ByVal value As Boolean)
                _canCanceled = value
                OnChange()
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The base of the import and export processes: the worker thread a process sets in
    ''' CurrentThread, its progress (ProcArgs), the error it stopped on and its cancelling.
    ''' </summary>
    Public Class ThreadProc

        Public ReadOnly Property ProcArgs As New ThreadProcEventArgs()
        Public Property CurrentThread As Thread
        Public Property ThreadCanceled As Boolean
        Public Property ThreadException As Exception

        ''' <summary>Starts CurrentThread in the background.</summary>
        Public Overridable Sub Start()
            ThreadException = Nothing
            ThreadCanceled = False
            ProcArgs.State = State.Started
            CurrentThread.IsBackground = True
            CurrentThread.Start()
        End Sub

        ''' <summary>Keeps the error the worker stopped on and marks the process failed.</summary>
        Protected Sub ErrorThread(ByVal ex As Exception)
            ThreadException = ex
            ProcArgs.Message = ex.Message
            ProcArgs.State = State.Error
        End Sub

        ''' <summary>The user's request to stop; the worker looks at ProcArgs.State and stops.</summary>
        Public Overridable Sub Cancel(ByVal form As Form)
            ThreadCanceled = True
            ProcArgs.State = State.Canceled
        End Sub

    End Class

End Namespace
