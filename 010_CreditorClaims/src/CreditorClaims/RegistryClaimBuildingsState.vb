Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The claims for the transfer of premises of every construction object of the procedure (RegistryClaimBuildingsContentControl).</summary>
Public Class RegistryClaimBuildingsState
    Inherits GridViewState

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' The archived versions too while the archive is shown (ARegistryBShowArch).
            Dim ds = CreditorClaimBO.GetAllByManProcId(GARTAROState.ManProcId, GALRIRIX.GARTARO.Common.Settings.Instance.ARegistryBShowArch)
            For Each claim In ds.CreditorClaim.Where(Function(row) row.Isbuilding_idNull()).ToList()
                ds.CreditorClaim.Rows.Remove(claim)
            Next
            Return ds.CreditorClaim
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "claim_id"
        End Get
    End Property
End Class
End Namespace
