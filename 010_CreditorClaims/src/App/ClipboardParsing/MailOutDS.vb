' Two grid-page states, each of which loads a typed dataset for GARTAROState.ManProcId, narrows it
' by the first item of the current filter, and gives one of its tables to the GridViewState base
' as the grid's source. Loading is lazy. DataSource reads through the DS_ property, which queries
' only while its cached field is Nothing, so ClearDataSource is how a caller forces a new query
' after the filter or procedure id changes. After each query, derived row fields are filled in: a
' registry-inclusion flag for outgoing mail, and a numeric registry number for the registry.
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims
Imports CardIndex

Namespace App.ClipboardParsing

    Public Class MailOutPage
        Inherits GridViewState

        ''' <summary>
        ''' Cached dataset. Nothing means the next read of DS_MailOut or DataSource runs the query
        ''' again.
        ''' </summary>
        Dim _MailOut As MailOutDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_MailOut.MailOut
            End Get
        End Property

        Public Property DS_MailOut() As MailOutDS
            Get
                CheckFirstLoading()
                If _MailOut Is Nothing Then
                    ' Built from only the first item of CurrentFilter. Its FilterWhere text and
                    ' FilterParams go to GetByFilter as a pair, so both must come from this same
                    ' object.
                    Dim fw As New CustomFilterParams(CurrentFilter.First, " WHERE ")

                    ' The query has to come first, because the reply and number steps below work
                    ' on the dataset it returns.
                    _MailOut = MailOutBO.GetByFilter(GARTAROState.ManProcId, False, fw.FilterWhere, fw.FilterParams)
                    MailOutBO.SetReplyForMailOut(GARTAROState.ManProcId, _MailOut)
                    Call (New MailNumberProcessor).FillMailNumbers(_MailOut.MailOut, GARTAROState.ManProcId)
                    For Each mo As MailOutDS.MailOutRow In _MailOut.MailOut
                        ' A row is included in the registry exactly when mail_registry_id holds a
                        ' value: an id of 12 gives True and DBNull gives False. This runs on every
                        ' reload, so a flag changed in the grid is overwritten the next time the
                        ' data loads.
                        mo._include_in_registry = Not mo.Ismail_registry_idNull
                    Next
                End If
                Return _MailOut
            End Get

            Set(ByVal value As MailOutDS)
                ' Assigning a dataset skips the query and the row processing above. Assigning
                ' Nothing works like ClearDataSource.
                _MailOut = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            _MailOut = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "mail_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return MailOutFO.FieldSpecs
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As IList
            Get
                Return MailOutFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType() As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.MailOut
            End Get
        End Property

    End Class

    Public Class MailRegistryPage
        Inherits GridViewState

        Dim _MailRegistry As MailRegistryDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_MailRegistry.MailRegistry
            End Get
        End Property

        Public Property DS_MailRegistry() As MailRegistryDS
            Get
                CheckFirstLoading()
                If _MailRegistry Is Nothing Then
                    Dim fw As New CustomFilterParams(CurrentFilter.First, " WHERE ")

                    _MailRegistry = MailRegistryBO.GetByFilter(GARTAROState.ManProcId, fw.FilterWhere, fw.FilterParams)

                    For Each mailReg As MailRegistryDS.MailRegistryRow In _MailRegistry.MailRegistry
                        ' registry_number is text, so its Long form is stored in _mail_no for
                        ' every row. How non-numeric text converts depends on
                        ' StringUtil.CastStrToLong.
                        mailReg._mail_no = StringUtil.CastStrToLong(mailReg.registry_number)
                    Next
                End If
                Return _MailRegistry
            End Get
            Set(ByVal value As MailRegistryDS)
                _MailRegistry = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            _MailRegistry = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "registry_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return MailRegistryFO.FieldSpecs
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As IList
            Get
                Return MailRegistryFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType() As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.MailRegistry
            End Get
        End Property

    End Class
End Namespace
