' Lets the user edit one grid row's value in a small dialog whose editor adapts to the kind of
' value. The constructor captures the grid and the row index, and adds the row's name to the
' caption. On Load, SetupInfo uses the old value and the row's datasource and dataname cells to
' choose date, int, currency or text mode, and records the mode in _Type. In date mode every text
' change is validated, and OK is enabled only for a valid date. OK copies the text into ResultText
' before closing, while Cancel closes without touching it.
Imports GALRIRIX.GARTARO.Common
Imports log4net
Imports GALRIRIX.GARTARO.Common.Validation
Imports Xceed.Grid

Public Class FormChangePropsSimple

    Protected m_RowNumber As Integer
    Protected m_oldValue As String
    Protected _grid As GridControl
    Protected _gen As BaseGenerator
    Protected _lstIds As New ArrayList
    Protected _ManProcId As Guid
    Protected _ManagerID As Guid
    Protected _ProcedureID As Guid
    Protected _DeptorID As Guid
    Public _Type As String
    Public ResultText As String
    Protected SepChar As Char() = New Char() {"."c}
    Public IsUnderTesting As Boolean = False
    Private _context As GenerationContext

    ''' <summary>
    ''' Entries go to the logger named after the FormChangeProps type, not this class.
    ''' </summary>
    Protected Shared _log As ILog = LogManager.GetLogger(GetType(FormChangeProps))

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Public "

    ''' <summary>
    ''' Only this overload sets _grid and m_RowNumber, which DataSource, DataName and SetupInfo all
    ''' use to index _grid.DataRows, so the form works only when built through it.
    ''' </summary>
    Public Sub New(ByVal Context As GenerationContext, ByVal gen As BaseGenerator, ByVal ManProcId As Guid, ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, ByVal RowNumber As Integer, ByVal RowValue As String, ByVal grid As GridControl)
        Me.New()
        _ManProcId = ManProcId
        _ManagerID = ManagerID
        _ProcedureID = ProcedureID
        _DeptorID = DeptorID
        _context = Context
        _gen = gen
        m_RowNumber = RowNumber
        m_oldValue = RowValue
        _grid = grid
        Text += " - " & _grid.DataRows(m_RowNumber).Cells("name").Value
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Upper-cased so that SetupInfo's comparisons against uppercase literals ignore the cell's
    ''' case.
    ''' </summary>
    Private ReadOnly Property DataSource() As String
        Get
            Return CStr(_grid.DataRows(m_RowNumber).Cells("datasource").Value).ToUpper()
        End Get
    End Property

    Private ReadOnly Property DataName() As String
        Get
            Return CStr(_grid.DataRows(m_RowNumber).Cells("dataname").Value).ToUpper()
        End Get
    End Property

    Private Sub FormChangeProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetupInfo()

    End Sub

    Private Sub SetupInfo()
        ' A value that parses as a long date wins over every datasource rule. The text box is
        ' narrowed and the form shrunk to make room for the picker, which sits 2 pixels right of
        ' the box, and the box shows the short form of the date.
        If Util.IsDateString(m_oldValue.Trim(), Util.DateFormat.LongDate) Then
            dtPicker.Visible = True
            dtPicker.DateFormat = Util.DateFormat.ddMMyyyy
            txtValue.Width = 234
            Me.Width = Me.Width - 136
            m_oldValue = m_oldValue.Trim()
            _Type = "date"
            dtPicker.Location = New Point(txtValue.Location.X + 2 + txtValue.Width, txtValue.Location.Y)
            txtValue.Text = Util.GetDateLongToShort(m_oldValue)
        Else
            ' Both rules need datasource PRECONSTRUCTED and mostly compare only the first
            ' dot-separated segment, but CLAIM.COUNT must match whole. For example,
            ' deptoremployer.name becomes DEPTOREMPLOYER and gives int, while claim.count.total
            ' ends up as text.
            If DataSource = "PRECONSTRUCTED" _
                AndAlso (DataName.Split(SepChar)(0) = "DEPTOREMPLOYER" _
                    OrElse DataName = "CLAIM.COUNT") Then
                _Type = "int"
            ElseIf DataSource = "PRECONSTRUCTED" _
                AndAlso (DataName.Split(SepChar)(0) = "DEPTORBALANCEPRICE" _
                    OrElse DataName.Split(SepChar)(0) = "INCREASEASSET" _
                    OrElse DataName.Split(SepChar)(0) = "SUMCONTENTDEMAND" _
                    OrElse DataName.Split(SepChar)(0) = "SUMINCLDEMAND") Then
                _Type = "currency"
            Else
                dtPicker.Visible = False
                _Type = "text"
            End If
            txtValue.Text = m_oldValue
        End If
        ' The height adds both buttons' top and height plus 10; with both buttons at Y 60 and 23
        ' high, the form becomes 176 tall.
        Me.Height = btnOk.Height + btnOk.Location.Y + btnCancel.Height + btnCancel.Location.Y + 10
        txtValue.Select()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ResultText = txtValue.Text
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' These helpers read column 2 and write column 5 of a DataRow by position. ListType, OneType,
    ''' FreeType and DateType each put a fixed placeholder into column 5 through Valued.
    ''' </summary>
    Private Function GetRowDatasource(ByVal row As System.Data.DataRow) As String
        Return row.Item(2).ToString.ToLower
    End Function

    Private Sub Valued(ByVal row As System.Data.DataRow, ByVal value As Object)
        row.Item(5) = value
    End Sub

    Private Sub ListType(ByVal row As System.Data.DataRow)
        Me.Valued(row, "список")
    End Sub

    Private Sub OneType(ByVal row As System.Data.DataRow)
        Me.Valued(row, "-")
    End Sub

    Private Sub FreeType(ByVal row As System.Data.DataRow)
        Valued(row, "")
    End Sub

    Private Sub DateType(ByVal row As System.Data.DataRow)
        Me.Valued(row, "«___» ______________ ______г.")
    End Sub

    Private Sub ChangeRowMan(ByVal value As String)
        _grid.DataRows(m_RowNumber).Cells("value").Value = value
    End Sub

    Private Function GetMandValue() As String
        Return CStr(_grid.DataRows(m_RowNumber).Cells("value").Value)
    End Function

    Private Function GetDocumentId() As Object
        Return _grid.DataRows(m_RowNumber).Cells("document_id").Value
    End Function

    ''' <summary>
    ''' Both overloads always write to the log, but the on-screen alert is skipped when
    ''' IsUnderTesting is set, so no dialog appears under test.
    ''' </summary>
    Private Sub Log(ByVal text As String)
        _log.ErrorFormat("{0}.{1} {2}", DataSource, DataName, text)
        If Not IsUnderTesting Then
            Alert.Warning(Me, text)
        End If
    End Sub

    Private Sub Log(ByVal ex As Exception)
        _log.Error(ex)
        If Not IsUnderTesting Then
            Alert.ShowErrorBox(ex)
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this is wired to txtValue.TextChanged and acts only in date mode; in other
    ''' modes OK is never revalidated.
    ''' </summary>
    Private Sub dtPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
        If dtPicker.Visible Then
            btnOk.Enabled = IsValidDate()
        End If
    End Sub

    ''' <summary>
    ''' ValidationContext checks txtValue as a date and reports through tipValidation; Validated
    ''' carries the outcome.
    ''' </summary>
    Private Function IsValidDate() As Boolean
        Dim ctx As New ValidationContext(tipValidation)
        ctx.ValidateDate(txtValue)
        Return ctx.Validated
    End Function

#End Region

End Class
