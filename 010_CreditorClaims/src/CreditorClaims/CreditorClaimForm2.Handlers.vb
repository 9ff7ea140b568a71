Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm2

        ''' <summary>The document types a claim rests on, offered in cmbClaimDocumentType.</summary>
        Private Shared ReadOnly ClaimDocumentTypes As Object() = {"Договор", "Решение суда", "Определение суда", "Постановление суда", "Судебный приказ", "Исполнительный лист", "Акт сверки", "Счёт"}

        ''' <summary>The claims a pledge of this claim secures: the claim, or every claim of its co-creditors' group.</summary>
        Private ReadOnly Property Claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
            Get
                Dim claimRow = _registryData.CreditorClaim(0)
                If claimRow.Isclaim_group_idNull() Then Return _registryData.CreditorClaim
                Return CreditorClaimBO.GetByClaimGroupId(claimRow.claim_group_id, Nothing).CreditorClaim
            End Get
        End Property

        Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            Cursor = Cursors.WaitCursor
            Try
                LoadClaimData()
                FillReasonOptions()
                ConfigureGrids()
                LoadClaimForm()
                If Not IsNew AndAlso Not _forceCreate Then
                    RefreshClaimView()
                    LoadCoOwners()
                    BuildSortMenu(ctlHistoryGrid, mnuSortPopup, AddressOf OnHistoryColumnSortClick)
                    BuildSortMenu(ctlPawnGrid, mnuSortPawnPopup, AddressOf OnPawnColumnSortClick)
                End If
                pvCreditor.ValidMessage = "Поле не может быть пустым"
                ' Set before LoadBrowser, so that the page's window.external reaches this form from its first script.
                UcCreditor1.webBrowser.ObjectForScripting = Me
                UcCreditor1.PathToIndex = GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.RegistryIndex
                UcCreditor1.LoadBrowser()
                UpdateButtonsByClaimValidity()
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Me.Close()
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>Saves the claim (not for a locked view); a refusal or an error keeps the dialog open.</summary>
        Private Sub OpenNewContact(sender As Object, e As EventArgs) Handles btnOK.Click
            If _isHistoryLoaded Then Return
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup,
                        If(IsNew OrElse _forceCreate, GARTARO.Common.CS.AppCommands.CommonEmployer.Create, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Me.DialogResult = DialogResult.None
                    Return
                End If
                SaveClaim(True)
            Catch ex As Exception
                Me.DialogResult = DialogResult.None
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

        Private Sub cbInclude_CheckedChanged(sender As Object, e As EventArgs) Handles cbInclude.CheckedChanged
            ' An exclusion is possible only for an included claim.
            cbExclude.Enabled = cbInclude.Enabled AndAlso cbInclude.Checked
            mtbExcludeDate.Enabled = cbExclude.Enabled
            txtNumberLine.Enabled = cbInclude.Checked
            Dim claimRow = _registryData.CreditorClaim(0)
            If Not cbInclude.Checked Then
                txtNumberLine.Clear()
            ElseIf txtNumberLine.Text = String.Empty AndAlso Not claimRow.IsincludeNull AndAlso claimRow.include AndAlso Not claimRow.Isnumber_lineNull() Then
                txtNumberLine.Text = claimRow.number_line.ToString()
            End If
            cbExclude.Checked = False
            If Not cbInclude.Checked Then
                chkCreateArch.Checked = False
                mtbDateIn.Text = String.Empty
            ElseIf Not ValidationContext.DateIsValid(mtbDateIn, False) Then
                mtbDateIn.Text = Date.Now.ToShortDateString()
            End If
            UpdateButtonsByClaimValidity()
        End Sub

        Private Sub cbExclude_CheckedChanged(sender As Object, e As EventArgs) Handles cbExclude.CheckedChanged
            If Not cbExclude.Checked Then
                mtbExcludeDate.Text = String.Empty
                txtExcludeReason.Text = String.Empty
            Else
                mtbExcludeDate.Text = Date.Now.ToShortDateString()
            End If
            ' The exclusion date and reason are editable only on a root record.
            Dim claimRow = _registryData.CreditorClaim(0)
            mtbExcludeDate.Enabled = cbExclude.Checked AndAlso (claimRow.Isroot_idNull() OrElse claimRow.root_id = claimRow.claim_id)
            txtExcludeReason.Enabled = mtbExcludeDate.Enabled
            UpdateButtonsByClaimValidity()
        End Sub

        ''' <summary>An archive copy takes the next free line number; the current line keeps its stored one.</summary>
        Private Sub OnCreateArchiveChanged(sender As Object, e As EventArgs) Handles chkCreateArch.CheckedChanged
            lblNumberLineNext.Visible = chkCreateArch.Checked
            txtNumberLineNext.Visible = chkCreateArch.Checked
            txtNumberLine.ReadOnly = chkCreateArch.Checked
            Dim claimRow = _registryData.CreditorClaim(0)
            If chkCreateArch.Checked Then
                txtNumberLineNext.Text = CreditorRegistryBO.GetNextNumberLine(ManprocId, Queue, Part, Guid.Empty, Nothing).ToString()
                txtNumberLine.Text = DBCommon.StringDBValue(claimRow, "number_line", DBCommon.DBTypeEnum.Number)
                mtbSaveChangedDate.Text = Date.Now.ToShortDateString()
            Else
                txtNumberLineNext.Clear()
                mtbSaveChangedDate.Text = String.Empty
            End If
            UpdateButtonsByClaimValidity()
        End Sub

        ''' <summary>
        ''' The note of the archive copy: its next line number and the change date, with the
        ''' manager's name. Only an empty note or one written this way is replaced.
        ''' </summary>
        Private Sub CreateArchiveHistoryRecord()
            If txtNote.Text.Trim.Length = 0 OrElse Regex.IsMatch(txtNote.Text, "№\d+\s*от\s*\d{2}\.\d{2}\.(\d{2}|\d{4});\s*\w*\s*\w\.\w\.$") Then
                Dim lineNext As Long
                Dim changeDate As Date
                If Long.TryParse(txtNumberLineNext.Text, lineNext) AndAlso Date.TryParse(mtbSaveChangedDate.Text, changeDate) Then
                    txtNote.Text = String.Format("№{0} от {1}; {2}{3}", lineNext, changeDate.ToShortDateString(), "________", ManagerBO.GetManagerName(_managerProcedureRow.manager_id, True))
                Else
                    txtNote.Clear()
                End If
            End If
        End Sub

        ''' <summary>The creditor picked in linkCreditor (its Tag holds the id); Guid.Empty when none is, or the picker is not used.</summary>
        Private Function GetContactIdForClaim() As Guid
            If linkCreditor.Tag Is Nothing OrElse Not _isDocumentValid OrElse String.IsNullOrEmpty(linkCreditor.Tag.ToString()) Then Return Guid.Empty
            Return New Guid(linkCreditor.Tag.ToString())
        End Function

        ''' <summary>The number the creditor already has in this queue's list, or -1 when it has none there.</summary>
        Private Function FindCreditorNumber(ByVal contactId As Guid) As Long
            If contactId = Guid.Empty Then Return -1
            Return CreditorRegistryBO.GetCreditorNumberByQueue(ManprocId, contactId, CByte(Queue))
        End Function

        ''' <summary>After a creditor is picked or saved: its number in the queue's list, and the buttons.</summary>
        Private Sub RefreshCreditorInfo()
            Dim number As Long = FindCreditorNumber(GetContactIdForClaim())
            If number > 0 Then
                txtCreditor_no.Text = number.ToString()
            ElseIf IsNew Then
                txtCreditor_no.Clear()
            End If
            UpdateButtonsByClaimValidity()
        End Sub

    End Class
End Namespace
