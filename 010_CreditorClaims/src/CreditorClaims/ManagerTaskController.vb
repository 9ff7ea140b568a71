''' <summary>
''' The main form's keeper of the manager's task list (the task panels ask it for the tasks and
''' hand it their answers). The main form makes it at its start; the tasks' own members come in
''' with the task panels, which wait for the task engine (GARTARO.Robot, not in the tree).
''' </summary>
Public Class ManagerTaskController
End Class
