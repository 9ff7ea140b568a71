#Region "Imports"


#End Region ' Imports


Namespace CreditorClaims
Public Class MenuEntry
    Public Permission As ProcedureScope
    Public Action As GALRIRIX.GARTARO.UIBase.Action
    Public Parameters() As String
    Public Children() As MenuEntry = Nothing

    Dim _view As GALRIRIX.GARTARO.UIBase.IView = Nothing

    Public Sub New(theAction As GALRIRIX.GARTARO.UIBase.Action, theMenuItem As ProcedureScope)
        Permission = theMenuItem
        Action = theAction
    End Sub

    Public Sub New(theAction As GALRIRIX.GARTARO.UIBase.Action, theArgs() As String, theMenuItem As ProcedureScope)
        Parameters = theArgs
        Permission = theMenuItem
        Action = theAction
    End Sub

    Public Sub New(theChilds() As MenuEntry)
        Children = theChilds
    End Sub


End Class
End Namespace
