' Always-disabled status entry. Its Execute, which also runs during construction, sets the title
' to say whether the master database is reachable according to the controller's GARTAROState.
Namespace GALRIRIX.GARTARO.UI

Public Class UIActionStatus
    Inherits UIAction
    Public Sub New()
        MyBase.New("Статус: доступна основная база", String.Empty)
        _isEnabled = False
    End Sub

    Public Overrides Sub Execute()
        UpdateTitle()
    End Sub

    Private Sub UpdateTitle()
        _title = IIf(CType(UIBase.GARTAROBaseController.Instance, UIBase.GARTAROBaseController).GARTAROState.IsAccessMasterDB, _
                     "Статус: доступна основная база", _
                     "Статус: нет связи с основной базой")

        OnPropertyChanged("Title")
    End Sub

End Class
End Namespace
