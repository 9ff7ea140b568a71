' Grid view state that reads its table from an adapter; subclasses must override Adapter, because
' the base property returns Nothing and DataSource calls GetTable on it.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class AdapterDataView
    Inherits GridViewState

    Protected Sub New(iView As IView)
        MyBase.New(iView)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            Return Adapter.GetTable()
        End Get
    End Property


    Public Overridable ReadOnly Property Adapter As BaseAdapter
        Get
            Return Nothing
        End Get
    End Property
End Class
End Namespace
