Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' The program's application context: Application.Run keeps it, and with it the program, alive
''' while the start dialogs and the main window replace each other. MainForm is the window whose
''' closing ends the program; the login, settings and main windows set it as they take over.
''' </summary>
Public Class GAppContext
    Inherits ApplicationContext

    Private Shared ReadOnly _instance As New GAppContext()

    Public Shared ReadOnly Property Instance As GAppContext
        Get
            Return _instance
        End Get
    End Property

    Private Sub New()
    End Sub
End Class
End Namespace
