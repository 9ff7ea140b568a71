Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The list of the construction objects of the procedure (RegistryBuildingsGrid): number, name,
''' address, what was paid to the builder and what it still owes.
''' </summary>
Public Class RegistryBuildingsViewState
    Inherits GridViewState

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return BuildingBO.GetByManProc(GARTAROState.ManProcId).Building
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "building_id"
        End Get
    End Property
End Class
End Namespace
