' Composite action with a title and no help key. Execute runs each child's Execute in list order,
' so SubActions must not be Nothing when Execute is called.
Namespace GALRIRIX.GARTARO.UI
Public Class ParentAction
    Inherits UIActionBase

    Private _subActions As List(Of UIActionBase)
    Public Property SubActions() As List(Of UIActionBase)
        Get
            Return _subActions
        End Get
        Set(ByVal value As List(Of UIActionBase))
            _subActions = value
            OnPropertyChanged("SubActions")
        End Set
    End Property

    Public Sub New(title As String, subActions As List(Of UIActionBase))
        MyBase.New(title, String.Empty)
        Me.SubActions = subActions
    End Sub

    Public Overrides Sub Execute()
        For Each modelAction In _subActions
            modelAction.Execute()
        Next
    End Sub
End Class
End Namespace
