' Asks the user to confirm or edit a contract's expiration date in a modal dialog, with the
' contractor, contract line and amount shown above the date box as context. The shared Show
' function is the entry point: it builds the form through the data constructor, shows it modally
' and turns the result into a DateTime. While the dialog is open, every text change re-runs
' validation and enables the OK button only for a filled-in, valid date.
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Public Class FormAskContractExpirationDate

    Public Sub New()
        MyBase.New()
        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The label gets three parts joined by a comma and a line break, and the date box starts with
    ''' the proposed ending in short-date format.
    ''' </summary>
    Public Sub New(ByVal ending As DateTime, ByVal contract As ManagerProcedureTeamDS.ManagerProcedureTeamRow)
        Me.New()
        Me.lblInfo.Text = GARTARO.Data.BO.ManagerProcedureTeamBO.SafeGetContractor(contract, True) + "," + vbCrLf + _
                          GARTARO.Data.BO.ManagerProcedureTeamBO.SafeGetContractLine(contract) + "," + vbCrLf + _
                          GARTARO.Data.BO.ManagerProcedureTeamBO.SafeGetContractAmount(contract, True)
        Me.txtDate.Text = Util.GetDate(ending, Util.DateFormat.ShortDate)
    End Sub

    ''' <summary>
    ''' Runs the required check and then the date check on the same context, so the result is False
    ''' if either one fails.
    ''' </summary>
    Private Function IsValid() As Boolean
        Dim ctx As New Common.Validation.ValidationContext(Me.tipValidation)
        ctx.ValidateRequired(Me.txtDate, -1)
        ctx.ValidateDate(Me.txtDate)
        Return ctx.Validated
    End Function

    Private Sub _txtdate_OnChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged
        Me.btnOk.Enabled = IsValid()
    End Sub

    ''' <summary>
    ''' In test mode the proposed date comes back unchanged and no form is created. Cancel gives
    ''' DateTime.MinValue, which callers must treat as "no answer". Any other result parses the box
    ''' text in the same short format it was written in.
    ''' </summary>
    Public Shared Function Show(ByVal Parent As IWin32Window, ByVal ending As DateTime, ByVal contract As ManagerProcedureTeamDS.ManagerProcedureTeamRow, Optional ByVal isTest As Boolean = False) As DateTime
        If isTest Then
            Return ending
        End If
        Using fc As New FormAskContractExpirationDate(ending, contract)
            If DialogResult.Cancel = fc.ShowDialog(Parent) Then
                Return DateTime.MinValue
            Else
                Return Util.ParseDate(fc.txtDate.Text, Util.DateFormat.ShortDate)
            End If
        End Using
    End Function

End Class
