' Supplies the settings for the account lookup keyed "debtoraccount", a single-entry DeptorAccount
' filter picker. A subclass reuses those settings unchanged under the key "debtoraccountany".
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid
Imports GARTARO.Model


Public Class InitLookupDebtorAccount
    Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "debtoraccount"
        End Get
    End Property

    ''' <summary>
    ''' Type reports "account" independently of Name, and the subclass inherits this value as is.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As String
        Get
            Return "account"
        End Get
    End Property

    ''' <summary>
    ''' Uses the standard lookup and leaves IsMultiSelect unset, unlike the other pickers, which set it
    ''' to True.
    ''' </summary>
    Public Overrides Function Create(ByVal dataname As String) As Lookup.LookupSettings
        MyBase.Create(dataname)
        Return New Lookup.LookupSettings("Выбор банковского счета", New Lookup.LookupFilter() {
            Lookup.LFilters.DeptorAccount}, Lookup.TypeLookup.Lookup)
    End Function
End Class

''' <summary>
''' Overrides only Name, so Create and Type come from the parent and both keys yield identical
''' settings.
''' </summary>
Public Class InitLookupDebtorAccountAny
    Inherits InitLookupDebtorAccount
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "debtoraccountany"
        End Get
    End Property
End Class
