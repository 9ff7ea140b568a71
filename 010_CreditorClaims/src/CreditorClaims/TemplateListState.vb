' Holds the list view's per-instance selections: mode, filter, grouping, search text and the
' current template row. The controller writes these values, and the view reads them when it
' reloads or reports a selection. Only the Filter setter notifies anyone; the other setters just
' store.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class TemplateListState
    Inherits BaseState

    Public ReadOnly Property ParentControl() As TemplateListView
        Get
            Return DirectCast(Me.View, TemplateListView)
        End Get
    End Property

    Private m_mode As TemplateListView.DocumentListMode
    Private m_searchText As String
    Private m_Filter As String
    Private m_GroupBy As String
    ''' <summary>
    ''' Stays Nothing until the grid's current row changes to a data row.
    ''' </summary>
    Private m_Template As DocumentGroupValuesDS.DocumentGroupValuesRow = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Property SearchText() As String
        Get
            Return m_searchText
        End Get
        Set(ByVal Value As String)
            m_searchText = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return m_Filter
        End Get
        Set(ByVal Value As String)
            m_Filter = Value
            ' Raised after the field is assigned, with the view's toolbar as the target, so the
            ' toolbar can update which filter item is checked.
            MyBase.RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.TemplateListToolBar)
        End Set
    End Property

    Public Property GroupBy() As String
        Get
            Return m_GroupBy
        End Get
        Set(ByVal Value As String)
            m_GroupBy = Value
        End Set
    End Property

    Public Property Template() As DocumentGroupValuesDS.DocumentGroupValuesRow
        Get
            Return Me.m_Template
        End Get
        Set(ByVal Value As DocumentGroupValuesDS.DocumentGroupValuesRow)
            Me.m_Template = Value
        End Set
    End Property

    Public Property Mode() As TemplateListView.DocumentListMode
        Get
            Return Me.m_mode
        End Get
        Set(ByVal Value As TemplateListView.DocumentListMode)
            Me.m_mode = Value
        End Set
    End Property


End Class
End Namespace
