' Backs a grid with one kind of MailOther document, fixed at construction. DataSource reads
' through DS_MailOther, which queries the current procedure's rows only when nothing is cached and
' then keeps them. ClearDataSource drops the cache, so the next read queries again. The document
' type also chooses the filter specs, the predefined filters and the filter type: order or other.
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace Hashing
    ''' <summary>
    ''' Data source for the orders or the other documents of the current procedure (the MailOther rows
    ''' of one document_type), cached until ClearDataSource, as MailAgreementPage.
    ''' </summary>
    Public Class MailOtherPage
        Inherits GridViewState

        ''' <summary>
        ''' Set once in the constructor. It chooses both which documents are loaded and which filter
        ''' set applies.
        ''' </summary>
        Private ReadOnly _documentType As MailOtherDS.document_enum
        ''' <summary>
        ''' Nothing means not loaded. DS_MailOther fills it and ClearDataSource empties it.
        ''' </summary>
        Dim _MailOther As MailOtherDS

        Public Sub New(ByVal view As IView, ByVal documentType As MailOtherDS.document_enum)
            MyBase.New(view)
            _documentType = documentType
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return DS_MailOther.MailOther
            End Get
        End Property

        Public ReadOnly Property DS_MailOther() As MailOtherDS
            Get
                ' Runs on every read, before the cache is checked, including reads that return the
                ' cached set.
                CheckFirstLoading()
                If _MailOther Is Nothing Then
                    ' Only the first of the current filters is used. It becomes a WHERE clause
                    ' with its parameters for the query.
                    Dim fw As New CustomFilterParams(CurrentFilter.First, " WHERE ")
                    _MailOther = MailOtherBO.GetByFilter(GARTAROState.ManProcId, _documentType, fw.FilterWhere, fw.FilterParams)
                    For Each mail As MailOtherDS.MailOtherRow In _MailOther.MailOther
                        ' Runs once per load, because later reads return the cached rows
                        ' unchanged. A mail_number of "12" is kept in _mail_no as 12.
                        mail._mail_no = StringUtil.CastStrToLong(mail("mail_number").ToString())
                    Next
                End If
                Return _MailOther
            End Get
        End Property

        Public Overrides Sub ClearDataSource()
            ' Only the cache is dropped. The next read queries with whatever filter is current by
            ' then.
            _MailOther = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "mail_id"
            End Get
        End Property

        Public Overrides ReadOnly Property FilterSpec() As FilterItemsSpecs
            Get
                ' Any document type other than order uses the MailOther specs, here and in the two
                ' properties below.
                Return If(_documentType = MailOtherDS.document_enum.order, MailOrderFO.FieldSpecs, MailOtherFO.FieldSpecs)
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As IList
            Get
                Return If(_documentType = MailOtherDS.document_enum.order, MailOrderFO.Instance.PredefinedFilters, MailOtherFO.Instance.PredefinedFilters)
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType() As GARTAROFilterTypes
            Get
                Return If(_documentType = MailOtherDS.document_enum.order, GARTAROFilterTypes.MailOrder, GARTAROFilterTypes.MailOther)
            End Get
        End Property

    End Class
End Namespace
