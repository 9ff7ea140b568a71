' Handles commands for the user lookup form and offers a Search toolbar action. Double click or
' Enter accepts the selection and closes the form with OK. Search, RClick, BDelete, BInsert and
' ResizeCtrl are taken and ignored; any other command goes to the base controller. A wait cursor
' is shown while a command runs, and any exception is reported in an error box.
imports GALRIRIX.GARTARO.Common
imports GALRIRIX.Common.UI.Base
imports System.Windows.Forms

Public Class UserLookupController
  Inherits GARTAROBaseController

#Region "Constants"

  Public Class Commands
    Public Const Search As String = "Search"
  End Class

  Public Class Actions
    Public Shared Search As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("Search", "", "", ActionTypes.Search)
  End Class

#End Region

  Public Sub New(view As IView)
    MyBase.New(view)
  End Sub

#Region "Properties"

  Public ToolbarActions() As GALRIRIX.Common.UI.Base.Action = {Actions.Search}

  Public ReadOnly Property ParentControl() As FormUserLookup
    Get
      Return CType(View, FormUserLookup)
    End Get
  End Property

#End Region

#Region "Commands"

  Public Overrides Function EnabledCommand(command As String) As Boolean
    Return MyBase.EnabledCommand(command)
  End Function

  Public Overrides Sub DoCommand(command As String)
    If EnabledCommand(command) Then
      ParentControl.Cursor = Cursors.WaitCursor

      Try
        Select Case command
          ' Accepting closes the dialog with OK, which the caller of ShowDialog treats as a
          ' choice.
          Case "DClick", "BEnter"
            AcceptResult()
          ' Listed here so these commands do nothing and never reach the base controller.
          Case "Search", "RClick"
          Case "BDelete", "BInsert"
          Case "ResizeCtrl"
          Case Else
            MyBase.DoCommand(command)
        End Select
      Catch ex As Exception
        Alert.ShowErrorBox(ex)
      Finally
        ' The cursor is restored even when the command failed.
        ParentControl.Cursor = Cursors.Default
      End Try
    End If
  End Sub

  Private Sub AcceptResult()
    ' DialogResult is set before Close, so ShowDialog returns OK.
    ParentControl.DialogResult = DialogResult.OK
    ParentControl.Close()
  End Sub

#End Region

End Class
