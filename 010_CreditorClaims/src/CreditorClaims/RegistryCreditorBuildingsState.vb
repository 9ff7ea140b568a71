Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The creditors' lines of the registry of premises: the lines of the procedure that stand on a construction object (RegistryCreditorBuildingsContentControl).</summary>
Public Class RegistryCreditorBuildingsState
    Inherits GridViewState

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' The archived versions too while the archive is shown (ARegistryBShowArch).
            Dim ds = CreditorRegistryBO.GetList(GARTAROState.ManProcId, 0, 0, withArchive:=GALRIRIX.GARTARO.Common.Settings.Instance.ARegistryBShowArch)
            For Each line In ds.CreditorRegistry.Where(Function(row) row.Isbuilding_idNull()).ToList()
                ds.CreditorRegistry.Rows.Remove(line)
            Next
            Return ds.CreditorRegistry
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "registry_id"
        End Get
    End Property
End Class
End Namespace
