' Builds and wraps the lookup form for a dataname and relays its results. Init picks the
' registered InitLookup whose Name equals the dataname's first segment and lets it create
' settings. It then copies the document, procedure, manager and debtor ids onto every filter and
' constructs the wrapper. IsContains runs the same name test without building anything. The
' wrapper raises LookupPropsClosed when its form closes, and GetResult returns the selected id and
' ids through that same InitLookup.
Imports GALRIRIX.GARTARO.UIBase.Lookup

Public Class LookupProps

    ''' <summary>
    ''' Reached only through Init. Lookup uses FormLookup; LightLookup uses
    ''' FormLightLookup.
    ''' </summary>
    Private Sub New(ByVal settings As LookupSettings, ByVal init As InitLookup)
        Select Case settings.TypeOfLookup
            Case TypeLookup.Lookup
                Lookup = New GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup.FormLookup(settings)
            Case TypeLookup.LightLookup
                Lookup = New GALRIRIX.GARTARO.UIBase.Lookup.LightLookup.FormLightLookup(settings)
        End Select
        _init = init
        ' Subscribers receive this wrapper and Nothing as event args, so the form's close reason
        ' is not passed on.
        AddHandler Lookup.FormClosed, AddressOf LookupForm_Closed
    End Sub

    Private _lookup As GALRIRIX.GARTARO.UIBase.Lookup.BaseLookupForm
    Public Property Lookup() As GALRIRIX.GARTARO.UIBase.Lookup.BaseLookupForm
        Get
            Return _lookup
        End Get
        Set(ByVal Value As GALRIRIX.GARTARO.UIBase.Lookup.BaseLookupForm)
            _lookup = Value
        End Set
    End Property

    Private ReadOnly _init As InitLookup
    ''' <summary>
    ''' Delegates to the InitLookup, giving the lowercased first segment of the dataname that Init
    ''' passed to Create.
    ''' </summary>
    Public ReadOnly Property Type() As String
        Get
            Return _init.Type
        End Get
    End Property

    Public Event LookupPropsClosed(ByVal props As LookupProps, ByVal e As System.EventArgs)

    Private Sub LookupForm_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        RaiseEvent LookupPropsClosed(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Reads the form's current BaseState, so select_item becomes a Guid and select_items an
    ''' ArrayList of Guids.
    ''' </summary>
    Public Sub GetResult(ByRef select_item As Object, ByRef select_items As ICollection)
        _init.GetResult(Lookup.BaseState, select_item, select_items)
    End Sub

    Private Shared ReadOnly SepChar As Char() = New Char() {"."c}

    ' Кандидаты...
    Private Shared Property Inits As InitLookup() = New InitLookup() _
    {
        New InitLookupContact, _
        New InitLookupDebitor, _
        New InitLookupAllCreditor, _
        New InitLookupDeptorCreditor, _
        New InitLookupUchSobr, _
        New InitLookupCreditor, _
        New InitLookupDebtorAccount, _
        New InitLookupDebtorAccountAny
    }

    Public Shared Function Init(ByVal dataname As String, ByVal DocId As Guid, ByVal ManProcId As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, Optional ByVal IsUnderTesting As Boolean = False) As LookupProps
        ' Only the first segment chooses the InitLookup, but the full dataname still goes to
        ' Create so a subclass can read later segments.
        Dim name As String = dataname.Split(SepChar)(0).ToLower
        Dim candidate = Inits.First(Function(row) row.Name = name)
        If Not candidate Is Nothing Then
            Dim settings = candidate.Create(dataname)
            If Not settings Is Nothing Then
                ' The test flag and the ids are set on the settings and on each of its filters
                ' before the form is built from them.
                settings.IsUnderTesting = IsUnderTesting
                For Each filter As LookupFilter In settings.Filters
                    filter.DocID = DocId
                    filter.ManProcId = ManProcId
                    filter.ManagerID = ManagerID
                    filter.DeptorID = DeptorID
                    filter.ProcedureID = ProcedureID
                Next
                Return New LookupProps(settings, candidate)
            End If
        End If
        Return Nothing
    End Function

    Public Shared Function IsContains(ByVal dataname As String) As Boolean
        Dim name As String = dataname.Split(SepChar)(0).ToLower
        ' The input is lowercased, so a Name is found only if it is itself lowercase, like
        ' contact.
        Return Inits.Count(Function(row) row.Name = name) > 0
    End Function

End Class
