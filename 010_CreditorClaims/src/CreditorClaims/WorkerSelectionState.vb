' Keeps a view's worker-selection state: the chosen worker row, the selected grid rows, two
' context IDs, the current worker ID and a debtor flag. Assigning the worker row or the row list
' raises a "CurrentItemChanged_ToolBar" state-changed event for the main form's worker toolbar;
' the other properties only store values.
Namespace CreditorClaims
Public Class WorkerSelectionState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    ''' <summary>
    ''' Starts as Nothing, so readers must handle the case where no worker has been chosen yet.
    ''' </summary>
    Private m_currentWorker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow = Nothing
    ''' <summary>
    ''' Guid.Empty here and in the next two fields marks an ID that has not been set.
    ''' </summary>
    Private m_DeptorID As Guid = Guid.Empty
    Private m_ManProcID As Guid = Guid.Empty
    Private m_CurrentWorkerID As Guid = Guid.Empty
    Private m_IsUserDeptor As Boolean = False
    ''' <summary>
    ''' Starts as an empty ArrayList, so Count can be read before any selection, but the setter
    ''' stores whatever it is given, Nothing included.
    ''' </summary>
    Private m_SelectedRows As System.Collections.IList = New ArrayList()

    Sub New(view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' The view given to the constructor must be the main form, or the conversion fails at runtime.
    ''' </summary>
    Public ReadOnly Property ParentControl() As C.ArbitrMainForm
        Get
            ' A new conversion runs on every access, since no typed reference is kept.
            Return View
        End Get
    End Property

    Public Property CurrentWorker() As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow
        Get
            Return m_currentWorker
        End Get
        Set(ByVal Value As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow)
            m_currentWorker = Value
            ' Setting the worker or the selected rows refreshes the toolbar. The ID and flag
            ' setters do not, so call RefreshToolBar after changing them.
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
        End Set
    End Property

    Public Property SelectedRows() As System.Collections.IList
        Get
            Return m_SelectedRows
        End Get
        Set(ByVal Value As System.Collections.IList)
            m_SelectedRows = Value
            ' There is no equality check, so assigning the same list again still raises the event.
            RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
        End Set
    End Property

    Public Property DeptorID() As Guid
        Get
            Return m_DeptorID
        End Get
        Set(ByVal Value As Guid)
            m_DeptorID = Value
        End Set
    End Property

    Public Property ManProcID() As Guid
        Get
            Return m_ManProcID
        End Get
        Set(ByVal Value As Guid)
            m_ManProcID = Value
        End Set
    End Property

    Public Property IsUserDeptor() As Boolean
        Get
            Return m_IsUserDeptor
        End Get
        Set(ByVal Value As Boolean)
            m_IsUserDeptor = Value
        End Set
    End Property

    Public Property CurrentWorkerID() As Guid
        Get
            Return m_CurrentWorkerID
        End Get
        Set(ByVal Value As Guid)
            m_CurrentWorkerID = Value
        End Set
    End Property


    'Обновить панель инструментов
    Public Sub RefreshToolBar()
        ' This uses the same event name and toolbar as the two setters, so handlers cannot tell
        ' which one raised it.
        RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.toolBarWorker)
    End Sub
End Class
End Namespace
