' Holds a creditor registry dataset and an account dataset together in one object, and offers
' shared helpers that open claim forms modally. Each helper returns the resulting claim row, or
' Nothing when the user does not confirm with OK. PickClaimFromQueue first shows a registration
' form, and only on OK hands its selected queue and part to ShowClaimEditor, which opens the claim
' editor with them. ShowClaimDialog opens the same editor form through a different constructor
' that takes no queue or part.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UI

Namespace CreditorClaims
Public Class ClaimDataSources
    Private _registryDS As CreditorRegistryDS
    Private _accDS As AccountDS
    Public Property RegistryDS() As CreditorRegistryDS
        Get
            Return _registryDS
        End Get
        Set(ByVal value As CreditorRegistryDS)
            _registryDS = value
        End Set
    End Property
    Public Property AccDS() As AccountDS
        Get
            Return _accDS
        End Get
        Set(ByVal value As AccountDS)
            _accDS = value
        End Set
    End Property
End Class
Public Class ClaimDialogs

    ''' <summary>
    ''' Apart from the constructor flag, the optional arguments are forwarded unchanged to
    ''' ShowClaimEditor; if the registration dialog is cancelled, no editor is shown at all.
    ''' </summary>
    Public Shared Function PickClaimFromQueue(ByVal AccountId As Guid, Optional ByVal showFormSelectQueuePart As Boolean = False, Optional ByVal g4Decision As Guid = Nothing, Optional ByVal g4DecisionParagraph As Guid = Nothing, Optional ByVal g4DecisionDate As String = "", Optional ByVal g4PartyNumber As String = "", Optional ByVal id As String = "", Optional ByVal claimIsFromPart As Boolean = False, Optional ByVal party As String = "", Optional ByVal m_court As String = "", Optional ByVal m_actions As String = "", Optional ByVal claimDirection As CreditorClaimForm2.SettingFlagsHolder = Nothing, Optional ByVal owner As Windows.Forms.IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow
        Using x As New ClaimRegistrationForm(showFormSelectQueuePart)
            If x.ShowDialog(owner) = DialogResult.OK Then
                Return ShowClaimEditor(AccountId, x.GetSelectedQueue, x.GetSelectedPart, g4Decision, g4DecisionParagraph, g4DecisionDate, g4PartyNumber, id, claimIsFromPart, party, m_court, m_actions, claimDirection, owner)
            End If
        End Using
        Return Nothing
    End Function
    Public Shared Function ShowClaimEditor(ByVal AccountId As Guid, ByVal QueueAddTo As Byte, ByVal PartAddTo As Byte, _
                                    Optional ByVal g4Decision As Guid = Nothing, _
                                    Optional ByVal g4DecisionParagraph As Guid = Nothing, _
                                    Optional ByVal g4PartyNumber As String = "", Optional ByVal id As String = "", Optional ByVal g4DecisionDate As String = "", Optional ByVal claimIsFromPart As Boolean = False, Optional ByVal party As String = "", Optional ByVal m_court As String = "", Optional ByVal m_actions As String = "", Optional ByVal claimDirection As CreditorClaimForm2.SettingFlagsHolder = Nothing, Optional ByVal owner As Windows.Forms.IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow
        ' The fourth argument is the comparison PartAddTo = 3, so a part of 3 passes True and any
        ' other part passes False; an empty string fills one constructor slot.
        Using f As New CreditorClaimForm2(AccountId, QueueAddTo, PartAddTo, PartAddTo = 3, g4Decision, g4DecisionParagraph, claimIsFromPart, m_court, party, g4PartyNumber, id, g4DecisionDate, "", m_actions)
            ' Supplied settings replace the form's own settings before it is shown; with Nothing
            ' the form keeps its defaults.
            If Not claimDirection Is Nothing Then
                f.FormSettings = claimDirection
            End If
            ' ClaimRow is read only on OK, and the Using block disposes the form after the return
            ' value has been taken.
            If f.ShowDialog(owner) = DialogResult.OK Then
                Return f.ClaimRow
            End If
        End Using
        Return Nothing
    End Function
    Public Shared Function ShowClaimDialog(ByVal AccountId As Guid, ByVal AccountGuid As Guid, Optional ByVal claimDirection As CreditorClaimForm2.SettingFlagsHolder = Nothing, Optional ByVal owner As Windows.Forms.IWin32Window = Nothing) As CreditorRegistryDS.CreditorClaimRow
        Dim f As New CreditorClaimForm2(AccountGuid, AccountId, False, False, False, Nothing)
        ' Stays Nothing unless the dialog ends with OK.
        Dim r As CreditorRegistryDS.CreditorClaimRow
        Try
            If Not claimDirection Is Nothing Then
                f.FormSettings = claimDirection
            End If

            If f.ShowDialog(owner) = DialogResult.OK Then
                r = f.ClaimRow
            End If
        Finally
            ' The Finally block disposes the form even if showing it throws, doing by hand what
            ' Using does in the helpers above.
            If Not f Is Nothing Then f.Dispose()
        End Try

        Return r
    End Function
End Class
End Namespace
