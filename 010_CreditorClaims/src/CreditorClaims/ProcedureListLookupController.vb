' Routes the procedure type lookup's commands. A confirming command closes the form with OK. The
' right click, Delete, Insert and resize commands are swallowed, and the rest go to the base
' controller. Disabled commands are ignored, and any exception is shown in an error box.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>The controller of the procedure type lookup: a double click or Enter confirms the chosen row.</summary>
Public Class ProcedureListLookupController
    Inherits GARTAROBaseController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property ParentControl() As ProcedureListLookupForm
        Get
            Return DirectCast(View, ProcedureListLookupForm)
        End Get
    End Property

    ''' <summary>
    ''' No command of this lookup is ever shown as checked.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Return False
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then Return
        Try
            Select Case command
                Case "DClick", "BEnter"
                    ParentControl.DialogResult = DialogResult.OK
                    ParentControl.Close()
                Case "RClick", "BDelete", "BInsert", "ResizeCtrl"
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
