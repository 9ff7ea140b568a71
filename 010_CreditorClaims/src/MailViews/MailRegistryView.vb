' Grid section for mail registries, sorted ascending by send_date and then by registry_number,
' which is compared through MailNumberComparer so that its numeric parts decide the order. While
' the registry list is empty, a centered text and link point the user to the outgoing-mail
' section. OnBeforeDataLoad sets their visibility, RefreshView sets their texts and positions,
' OnResize recenters them, and clicking the link switches sections. The texts are filled only when
' the state is procedure-dependent with a procedure selected; otherwise they are cleared, while
' visibility still follows the row count.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data

Namespace MailViews
    Partial Public Class MailRegistryView : Inherits CreditorClaims.GridSectionControl


#Region "Declarations"

        ''' <summary>
        ''' Both arrays are shared by every instance, and DefaultGroups and DefaultColumns return
        ''' the arrays themselves.
        ''' </summary>
        Private Shared m_groupingInfo As GroupingInfo() = _
        {
            New GroupingInfo("По типу документа", "registry_name")
        }

        Private Shared m_columnsInfo As ColumnInfo() = _
        {
            New ColumnInfo("send_date", "Отправлено", 150, True, True, GridColumnTypes.DateColumn, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("registry_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
            New ColumnInfo("registry_name", "Документ", 300, True, True),
            New ColumnInfo("mail_count", "Отправлений", 200, True, True),
            New ColumnInfo("russian_post_batch_amount", "Сумма, руб.", 200, True, True, GridColumnTypes.CurrencyColumn),
            New ColumnInfo("notes", "Заметки", 100, True, False)
        }

#End Region

#Region "Constructor"

        Public Sub New()
            Me.InitializeComponent()
        End Sub

#End Region

#Region "Properties"

        Public Overrides Property Controller() As IController
            Get
                ' Always returns the shared MailRegistryController instance; the setter only
                ' updates the base.
                Return App.Mail.MailRegistryController.MailRegistryControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState() As CreditorClaims.GridViewState
            Get
                Return New App.ClipboardParsing.MailRegistryPage(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As CreditorClaims.GridViewState
            Get
                ' Assumes the base State is a MailRegistryPage; any other type makes CType throw.
                Return CType(State, App.ClipboardParsing.MailRegistryPage)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
            Get
                Return m_groupingInfo
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
            Get
                Return m_columnsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "MailRegistry grid"
            End Get
        End Property

#End Region

#Region "Implementation"

        ''' <summary>
        ''' задает сравнение номеров реестров
        ''' </summary>
        Protected Overrides Sub OnBeforeDataLoad()

            If Me.ContentViewGrid.Grid.Columns("registry_number") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("registry_number").DataComparer = New CourtRecords.MailNumberComparer
            End If
            If Me.ContentViewGrid.Grid.Columns("russian_post_batch_amount") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("russian_post_batch_amount").HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
            End If

            ' Visibility follows the row count that DataSource holds at this point; the texts are
            ' set separately in RefreshView, and with empty texts the controls show nothing.
            Me.ShowEmptyListHint(Me.DataSource.Rows.Count = 0)

        End Sub

        ''' <summary>
        ''' The hint towards the outgoing mail shows only while the registry list is empty.
        ''' </summary>
        Private Sub ShowEmptyListHint(ByVal isEmpty As Boolean)
            Me.linkMailOut.Visible = isEmpty
            Me.txtMailOut.Visible = isEmpty
        End Sub

        Public Overrides Sub RefreshView()
            ' The hint text needs all three conditions; in every other case the texts are cleared,
            ' so an empty list with no procedure selected shows no hint.
            If Me.GARTAROState.IsProcedureDependent AndAlso Me.GARTAROState.IsProcedureSelected AndAlso Me.DataSource.Rows.Count = 0 Then
                Me.txtMailOut.Text = "Почтовый реестр формируется из раздела"
                Me.linkMailOut.Text = "Исходящая корреспонденция"
                ' The link is centered horizontally with its top at mid-height, and the text sits
                ' just above it: for an 800x600 view, a 120-wide link and a 20-high text, the link
                ' goes to (340, 300) and the text's top to y 280.
                Me.linkMailOut.Location = New System.Drawing.Point((Me.Width / 2) - (Me.linkMailOut.Width / 2), (((Me.Height / 2))))
                Me.txtMailOut.Location = New System.Drawing.Point((Me.Width / 2) - (Me.txtMailOut.Width / 2), ((Me.Height / 2) - Me.txtMailOut.Height))
            Else
                Me.txtMailOut.Text = String.Empty
                Me.linkMailOut.Text = String.Empty
            End If
            ' The base refresh runs last, after the hint texts and positions are set.
            MyBase.RefreshView()
        End Sub

        ''' <summary>
        ''' задает расположение надписей при изменении размера
        ''' </summary>
        Public Sub OnResize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
            ' Repeats the layout from RefreshView only while the list is empty, so the hint stays
            ' centered as the view is resized.
            If Me.DataSource.Rows.Count = 0 Then
                Me.linkMailOut.Location = New System.Drawing.Point((Me.Width / 2) - (Me.linkMailOut.Width / 2), (((Me.Height / 2))))
                Me.txtMailOut.Location = New System.Drawing.Point((Me.Width / 2) - (Me.txtMailOut.Width / 2), ((Me.Height / 2) - Me.txtMailOut.Height))
            End If
        End Sub

        ''' <summary>
        ''' переходит в раздел исходящей корреспонденции
        ''' </summary>
        ''' <param name="sender">Ссылка для перехода</param>
        ''' <param name="e">Аргументы события</param>
        Private Sub linkMailOut_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkMailOut.LinkClicked
            GARTAROBaseController.Instance.DoCommand("MailOutSection")
            ' The new section is recorded in the state between the switch command and the refresh,
            ' so the refresh runs with MailOutSection already current.
            Me.GARTAROState.CurrentSection = "MailOutSection"
            GARTAROBaseController.Instance.DoCommand("Refresh")
        End Sub

#End Region

    End Class

End Namespace
