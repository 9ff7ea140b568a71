Imports GALRIRIX.GARTARO.Model.Base

Namespace CreditorClaims
''' <summary>
''' The address dialog for the manager's and the association's addresses: the page's address
''' lookups are signed with the licence token, and on OK the chosen address is also given as an
''' AddressModel.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ManagerAddressForm
    Inherits GALRIRIX.GARTARO.WebForms.Forms.Base.Address.AddressForm

    Private ReadOnly _licenseToken As String

    Public Sub New(addressModel As String, licenseToken As String)
        MyBase.New(addressModel)
        _licenseToken = licenseToken
    End Sub

    Public Overrides Function GetToken() As String
        Return _licenseToken
    End Function

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then AddressModel = New AddressModel(AddressModelString)
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
