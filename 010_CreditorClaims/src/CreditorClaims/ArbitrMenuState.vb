Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The state of the template list form: the filter its templates are read by, whether excluded
''' templates are shown and the template of the current row.
''' </summary>
Public Class ArbitrMenuState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    Public Property CurrentFilter As String
    Public Property ShowExcluded As Boolean
    Public Property CurrentTemplate As DocumentGroupValuesDS.DocumentGroupValuesRow

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
