' Grid-page state for incoming mail. DataSource is the MailIn table of a MailDS that DS_MailIn
' queries for GARTAROState.ManProcId and the first current filter item, then caches until
' ClearDataSource sets it back to Nothing. After the query, the dataset goes to
' MailInBO.SetReplyForMailIn and then its MailIn table to FillMailNumbers. Both steps therefore
' run on every fetched row before the grid reads it.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims
Imports CardIndex

Namespace App.Mail
    Public Class MailInPage
        Inherits GridViewState

        Dim _Mail As MailDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_MailIn.MailIn
            End Get
        End Property

        Public Property DS_MailIn() As MailDS
            Get
                CheckFirstLoading()
                If _Mail Is Nothing Then
                    Dim fw As New CustomFilterParams(CurrentFilter.First, " WHERE ")

                    ' Unlike the outgoing page, no registry flag is set afterwards, so rows are
                    ' returned as the two calls below leave them.
                    _Mail = MailInBO.GetByFilter(GARTAROState.ManProcId, fw.FilterWhere, fw.FilterParams)
                    MailInBO.SetReplyForMailIn(GARTAROState.ManProcId, _Mail)
                    Call (New MailNumberProcessor).FillMailNumbers(_Mail.MailIn, GARTAROState.ManProcId)

                End If
                Return _Mail
            End Get
            Set(ByVal value As MailDS)
                _Mail = value
            End Set
        End Property

        ''' <summary>
        ''' Only drops the cache. The query runs again on the next read of DataSource or DS_MailIn.
        ''' </summary>
        Public Overrides Sub ClearDataSource()
            _Mail = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "mail_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                Return MailInFO.FieldSpecs
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As IList
            Get
                Return MailInFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType() As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.MailIn
            End Get
        End Property
    End Class

End Namespace
