' Holds one menu node: either a leaf pairing an action and its optional string parameters with a
' permission scope, or a group carrying only child entries.
#Region "Imports"


#End Region ' Imports


Namespace CreditorClaims
Public Class MenuEntry
    Public Permission As ProcedureScope
    Public Action As GALRIRIX.Common.UI.Base.Action
    Public Parameters() As String
    Public Children() As MenuEntry = Nothing

    Dim _view As GALRIRIX.Common.UI.Base.IView = Nothing

    Public Sub New(theAction As GALRIRIX.Common.UI.Base.Action, theMenuItem As ProcedureScope)
        Permission = theMenuItem
        Action = theAction
    End Sub

    Public Sub New(theAction As GALRIRIX.Common.UI.Base.Action, theArgs() As String, theMenuItem As ProcedureScope)
        Parameters = theArgs
        Permission = theMenuItem
        Action = theAction
    End Sub

    ''' <summary>
    ''' Group entries leave Action, Permission and Parameters unset.
    ''' </summary>
    Public Sub New(theChilds() As MenuEntry)
        Children = theChilds
    End Sub


End Class
End Namespace
