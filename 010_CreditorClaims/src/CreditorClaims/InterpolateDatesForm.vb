' Lets the user pick an interior row of the financial-analysis table by its date, shows the dates
' of the rows on either side, and asks the business layer to interpolate that row from its
' neighbours. Combo index k always stands for table row k+1, so the displayed range is rows k and
' k+2, and the button interpolates row k+1.
Namespace CreditorClaims
Public Class InterpolateDatesForm

    Private _ds As GALRIRIX.GARTARO.Data.FInanalizDataNbDS

    Public Sub New()
        InitializeComponent()
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Sub New(ByVal ds As GALRIRIX.GARTARO.Data.FInanalizDataNbDS)
        Me.New()
        Me._ds = ds
    End Sub

    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.comboDateFill()

        If Me.comboDate.SelectedIndex = -1 AndAlso Me.comboDate.Items.Count > 0 Then
            Me.comboDate.SelectedIndex = 0
        End If

        Me.comboDate_SelectedIndexChanged()
    End Sub

    ''' <summary>
    ''' Interpolation needs a row on each side of the target, so tables with fewer than three rows
    ''' leave the combo empty and make every handler a no-op.
    ''' </summary>
    Private Function HasEnoughRows() As Boolean
        'for calculate interpolate exist 3rows
        Return Me._ds.FinanalizDataNb.Count >= 3
    End Function

    ''' <summary>
    ''' Lists only the interior rows, 1 to Count-2, leaving out the first and last rows. With 5
    ''' rows, the combo gets 3 dates, for rows 1, 2 and 3.
    ''' </summary>
    Private Sub comboDateFill()
        If Me.HasEnoughRows Then
            With Me._ds.FinanalizDataNb
                For i As Int32 = 1 To .Count - 2
                    Me.comboDate.Items.Add(.Item(i).date_pick.ToString("d"))
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Example: selecting index 0 shows the dates of rows 0 and 2, the neighbours of row 1, which
    ''' is the row the combo shows at that index.
    ''' </summary>
    Private Sub comboDate_SelectedIndexChanged()
        If Me.HasEnoughRows Then
            With Me._ds.FinanalizDataNb
                Me.txtDateFrom.Text = .Item(Me.comboDate.SelectedIndex).date_pick.ToString("d")
                Me.txtDateTo.Text = .Item(Me.comboDate.SelectedIndex + 2).date_pick.ToString("d")
            End With
        End If
    End Sub

    ''' <summary>
    ''' Adding 1 turns the combo index back into the table row index, so index 0 interpolates row 1.
    ''' </summary>
    Private Sub btnInterpolate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInterpolate.Click
        If Me.HasEnoughRows Then
            Call GALRIRIX.GARTARO.Data.BO.FinanalizDataBO.InterpolateRowData(Me._ds, Me.comboDate.SelectedIndex + 1)
        End If
    End Sub


    Private Sub comboDate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboDate.SelectedIndexChanged
        Me.comboDate_SelectedIndexChanged()
    End Sub
End Class
End Namespace
