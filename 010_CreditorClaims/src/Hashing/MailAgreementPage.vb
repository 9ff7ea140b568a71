' Grid-page state for mail agreements. DataSource exposes the MailAgreement table of a
' MailAgreementDS. DS_MailAgreement queries that dataset for GARTAROState.ManProcId with the first
' item of the current filter, and keeps it until ClearDataSource. Each row from the query then
' gets a Long copy of its text mail_number in _mail_no before the grid sees it.
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace Hashing
    Public Class MailAgreementPage
        Inherits GridViewState

        ''' <summary>
        ''' Cached dataset shared by DataSource and DS_MailAgreement. The setter can replace it
        ''' without running a query.
        ''' </summary>
        Dim _MailAgreement As MailAgreementDS
        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_MailAgreement.MailAgreement
            End Get
        End Property

        Public Property DS_MailAgreement() As MailAgreementDS
            Get
                CheckFirstLoading()
                ' Loads only when nothing is cached, so a change of GARTAROState.ManProcId or of the
                ' filter shows only after ClearDataSource.
                If _MailAgreement Is Nothing Then
                    Dim fw As New CustomFilterParams(CurrentFilter.First, " WHERE ")

                    _MailAgreement = MailAgreementBO.GetByFilter(GARTAROState.ManProcId, fw.FilterWhere, fw.FilterParams)

                    For Each mail As MailAgreementDS.MailAgreementRow In _MailAgreement.MailAgreement
                        ' Runs once per query, over every row. A dataset assigned through the
                        ' setter keeps whatever _mail_no values it already had.
                        mail._mail_no = StringUtil.CastStrToLong(mail.mail_number)
                    Next
                End If
                Return _MailAgreement
            End Get
            Set(ByVal value As MailAgreementDS)
                _MailAgreement = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            _MailAgreement = Nothing
        End Sub

        ''' <summary>
        ''' Key column name reported to the base class. The incoming and outgoing mail pages report
        ''' the same name, mail_id.
        ''' </summary>
        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "mail_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return MailAgreementFO.FieldSpecs
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As IList
            Get
                Return MailAgreementFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType() As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.MailAgreement
            End Get
        End Property

    End Class
End Namespace
