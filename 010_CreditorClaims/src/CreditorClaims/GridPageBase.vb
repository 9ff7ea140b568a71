Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics.Serialization

Namespace CreditorClaims
''' <summary>
''' A page of a lookup (LookupFilter): its rows for the procedure chosen in the program, and the
''' making of a contact from a company found in the analytics service.
''' </summary>
Public MustInherit Class GridPageBase
    Inherits Lookup.LookupFilter

    ''' <summary>Takes the manager, procedure, debtor and manager's procedure chosen in the program.</summary>
    Protected Sub CheckGARTAROState()
        Dim state = TryCast(GARTAROBaseController.Instance.View.State, GartaroState)
        If state Is Nothing Then Return
        ManagerID = GartaroState.Manager_ID
        ProcedureID = state.ProcedureID
        DeptorID = state.DebtorID
        ManProcId = state.ManProcId
    End Sub

    ''' <summary>The company's full record from the analytics service (Nothing when it isn't had).</summary>
    Protected Function GetContactJuridical(ByVal contact As ContactLite) As ContactFull
        If contact Is Nothing OrElse String.IsNullOrEmpty(contact.id) Then Return Nothing
        Return GALRIRIX.GARTARO.Analytics.API.ContactAPI.Instance.GetInfoByContragent(contact.id)
    End Function

    ''' <summary>Splits the company's legal address (and its actual one, the legal one when it has
    ''' none) into post index, region, city and the rest.</summary>
    Protected Sub SplitContactAddresses(ByVal contact As ContactFull,
                                ByRef postIndex As String, ByRef region As String, ByRef city As String, ByRef address As String,
                                ByRef postIndex2 As String, ByRef region2 As String, ByRef city2 As String, ByRef address2 As String)
        SplitAddress(contact.address, postIndex, region, city, address)
        SplitAddress(If(String.IsNullOrEmpty(contact.addressf), contact.address, contact.addressf), postIndex2, region2, city2, address2)
    End Sub

    Private Shared Sub SplitAddress(ByVal text As String, ByRef postIndex As String, ByRef region As String, ByRef city As String, ByRef address As String)
        If String.IsNullOrEmpty(text) Then Return
        postIndex = Parser.GetPostIndex(text)
        region = Parser.GetRegion(text)
        city = Parser.GetCity(text)
        address = Parser.GetAddressWithCountry(text)
    End Sub

End Class
End Namespace
