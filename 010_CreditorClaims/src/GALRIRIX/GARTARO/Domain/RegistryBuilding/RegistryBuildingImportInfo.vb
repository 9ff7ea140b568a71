' Carries one register row as plain properties with no logic of its own, so the row's values and
' the ids found for it travel together in one object.
Namespace GALRIRIX.GARTARO.Domain.RegistryBuilding
''' <summary>
''' One row of the building-participants' register to import (ClipboardImportInfo reads it from
''' the clipboard; Cases.RegistryImporter writes its building, contact, register entry and claims).
''' The ids are set by the importer as it finds or creates the rows.
''' </summary>
Public Class RegistryBuildingImportInfo
    Public Property Number As String
    ''' <summary>
    ''' The Nullable dates and the creditor number can hold Nothing, which keeps a missing value
    ''' apart from a real date or number.
    ''' </summary>
    Public Property CreditorDateIn As Nullable(Of DateTime)
    Public Property CreditorNumber As Nullable(Of Long)
    Public Property CreditorName As String
    Public Property CreditorPassportId As String
    Public Property PassportSeries As String
    Public Property PassportNumber As String
    Public Property PassportGiven As String
    Public Property PassportDate As Nullable(Of DateTime)
    Public Property PassportCode As String
    Public Property Address As String
    Public Property PhoneNumber As String
    Public Property Email As String
    Public Property BankRequisites As String
    Public Property ClaimReasonDocumentNumber As String
    Public Property ClaimReasonDocumentDate As Nullable(Of DateTime)
    ''' <summary>
    ''' Decimal sums default to 0 when unset, so a sum left out and a sum of zero look the same
    ''' here.
    ''' </summary>
    Public Property ClaimSumPaid As Decimal
    Public Property ClaimSumUnpaid As Decimal
    Public Property BuildingNumber As String
    Public Property BuildingSquare As String
    Public Property RoomsCount As String
    Public Property BuildingSection As String
    Public Property BuildingLevel As String
    Public Property CostDDU As Decimal
    Public Property DateOfClaim As Nullable(Of DateTime)
    Public Property ClaimSum As Decimal
    Public Property ClaimType As String
    Public Property BuilderPaymentData As String
    Public Property ClaimCancelDate As Nullable(Of DateTime)
    Public Property ClaimCancelSum As Decimal
    Public Property ClaimExcludedReason As String
    Public Property ClaimChangedReason As String
    Public Property ProjectName As String
    Public Property HouseNumber As String
    Public Property HousingNumber As String
    Public Property BuildingName As String
    Public Property MarketPrice As Decimal
    Public Property DateOfNotificationCreditor As Nullable(Of DateTime)
    Public Property BuildingWasPassed As Boolean
    Public Property BuildingHasCompensation As Boolean
    Public Property AmountOfDamage As Decimal
    Public Property IsCoOwner As Boolean
    ''' <summary>
    ''' Unlike the Guid ids below, these group ids can stay Nothing when a row has no such group.
    ''' </summary>
    Public Property ClaimGroupId As Nullable(Of Guid)
    Public Property DamageClaimGroupId As Nullable(Of Guid)
    ''' <summary>
    ''' These ids are not Nullable, so they read Guid.Empty until set, and code reading them must
    ''' treat Guid.Empty as not yet found or created.
    ''' </summary>
    Public Property BuildingId As Guid
    Public Property BuildingNumberLine As String
    Public Property ContactId As Guid
    Public Property CreditorId As Guid
End Class
End Namespace
