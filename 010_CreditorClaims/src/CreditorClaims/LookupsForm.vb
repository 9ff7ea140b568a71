' Maintains several reference lists in one form: account categories for the type codes "I", "E",
' "D" and "P", custom personal property groups ("G") and commitments ("C"). Load fills each
' ListView, and every item's Tag holds the record's Guid, which edit and delete later cast back to
' find the record. The New, Edit and Delete handlers run an enterprise permission check and then
' act on the first visible list in a fixed order. AddLookup prompts for a name, creates or updates
' the record through the matching BO and reloads the list. DeleteLookup asks for confirmation,
' blocks deletion when dependent records exist, deletes and reloads.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.UIBase
Namespace CreditorClaims
Public Class LookupsForm

#Region " Ctor "

    ''' <summary>
    ''' The screen view is sent after InitializeComponent, so Text holds whatever the designer code
    ''' assigns rather than the default caption.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

#End Region

#Region " Form events "

    ''' <summary>
    ''' Each account list is filled by a one-letter type code. The button handlers pass the same
    ''' codes to AddLookup and DeleteLookup, so after a change a list reloads with its own type.
    ''' Commitments come from a separate BO and are loaded last.
    ''' </summary>
    Private Sub FormLookups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim typeID As AccountDS

        typeID = AccountCategoryBO.GetByType("I")
        FillList(lvIncomes, typeID)
        typeID = AccountCategoryBO.GetByType("E")
        FillList(lvExpenses, typeID)
        typeID = AccountCategoryBO.GetByType("D")
        FillList(lvDebit, typeID)
        typeID = AccountCategoryBO.GetByType("P")
        FillList(lvPassport, typeID)
        Dim table As ItemGroupDS = ItemGroupBO.GetCustomGroupForPhysicList()
        FillList(lvCustomGroupName, table)

        load_commitment()
    End Sub

#End Region

#Region " Constants definition "

    ''' <summary>
    ''' CType throws InvalidCastException if the controller singleton is not a MainMenuController.
    ''' </summary>
    Protected ReadOnly Property GARTAROState() As CreditorClaims.GartaroState
        Get
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

#End Region

#Region " Click Events "

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            ' The permission check applies only in enterprise mode. Any exception raised while
            ' checking is treated as a denial and gets the same warning.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' In a single-line If, ": Return" belongs to the Then part, so it runs only when that list
        ' is visible. Only the first visible list in this order is acted on. Each type letter must
        ' match the code used to fill that list in Load.
        If lvExpenses.Visible Then AddLookup(lvExpenses, "E", True) : Return
        If lvIncomes.Visible Then AddLookup(lvIncomes, "I", True) : Return
        If lvCommitment.Visible Then AddLookup(lvCommitment, "C", True) : Return
        If lvDebit.Visible Then AddLookup(lvDebit, "D", True) : Return  'типы дебета — цели расходов
        If lvPassport.Visible Then AddLookup(lvPassport, "P", True) : Return
        If lvCustomGroupName.Visible Then
            AddLookup(lvCustomGroupName, "G", True)
            ' After a group is added, the current view is refreshed only when the section is
            ' PersonalItemList, so that view picks up the changed group list.
            If GARTAROState.CurrentSection = "PersonalItemList" Then
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If

            Return
        End If

    End Sub


    ''' <summary>
    ''' Double-clicks are wired for the income, expense, commitment and debit lists only. Passport
    ''' types and custom groups can be edited only through the button.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click, lvIncomes.DoubleClick, lvExpenses.DoubleClick, lvCommitment.DoubleClick, lvDebit.DoubleClick
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' newElement is False here, so AddLookup returns at once when nothing is selected in the
        ' visible list.
        If lvExpenses.Visible Then AddLookup(lvExpenses, "E", False) : Return
        If lvIncomes.Visible Then AddLookup(lvIncomes, "I", False) : Return
        If lvCommitment.Visible Then AddLookup(lvCommitment, "C", False) : Return
        If lvDebit.Visible Then AddLookup(lvDebit, "D", False) : Return
        If lvPassport.Visible Then AddLookup(lvPassport, "P", False) : Return
        If lvCustomGroupName.Visible Then
            AddLookup(lvCustomGroupName, "G", False)
            If GARTAROState.CurrentSection = "PersonalItemList" Then
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If
            Return
        End If

    End Sub

    ''' <summary>
    ''' The delete permission is checked here and checked again inside DeleteLookup.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        If lvExpenses.Visible Then DeleteLookup(lvExpenses, "E") : Return
        If lvIncomes.Visible Then DeleteLookup(lvIncomes, "I") : Return
        If lvCommitment.Visible Then DeleteLookup(lvCommitment, "C") : Return
        If lvDebit.Visible Then DeleteLookup(lvDebit, "D") : Return
        If lvPassport.Visible Then DeleteLookup(lvPassport, "P") : Return
        If lvCustomGroupName.Visible Then
            DeleteLookup(lvCustomGroupName, "G")
            If GARTAROState.CurrentSection = "PersonalItemList" Then
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If
            Return
        End If
    End Sub


#End Region

#Region " Lookup Routines "

    ''' <summary>
    ''' Clears the list and rebuilds it, storing category_id in each Tag. An empty table leaves the
    ''' list empty.
    ''' </summary>
    Private Sub FillList(ByVal lv As ListView, ByVal table As AccountDS)
        lv.Items.Clear()

        For Each row As AccountDS.AccountCategoryRow In table.AccountCategory
            lv.Items.Add(row.category_name).Tag = row.category_id
        Next
    End Sub

    ''' <summary>
    ''' Same rebuild for item groups, with group_id in the Tag.
    ''' </summary>
    Private Sub FillList(ByVal lv As ListView, ByVal table As ItemGroupDS)
        lv.Items.Clear()

        For Each row As ItemGroupDS.ItemGroupRow In table.ItemGroup
            lv.Items.Add(row.name).Tag = row.group_id
        Next
    End Sub

    ''' <summary>
    ''' Reloads every commitment from CommitmentBO.GetAll and stores commitment_id in each Tag.
    ''' </summary>
    Private Sub load_commitment()
        Dim commitment As CommitmentDS
        commitment = CommitmentBO.GetAll
        Me.lvCommitment.Items.Clear()

        For Each r As CommitmentDS.CommitmentRow In commitment.Commitment
            Me.lvCommitment.Items.Add(r.commitment_name).Tag = r.commitment_id
        Next
    End Sub

    Private Sub DeleteLookup(ByVal lv As ListView, ByVal gid As String)
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' Returns before asking for confirmation when nothing is selected. With several items
        ' selected, only SelectedItems(0) is used.
        If lv.SelectedItems.Count = 0 Then Return

        If Not Alert.YesNo(Me, "Вы действительно хотите удалить выбранную запись?") Then Return

        ' Commitments are deleted with no dependency check, and the commitment list is reloaded on
        ' its own.
        If gid = "C" Then
            Dim id As Guid = CType(lv.SelectedItems(0).Tag, Guid)
            CommitmentBO.Delete(id)
            load_commitment()

            Return
        End If

        ' The budget check keys on the expense list being visible rather than on gid. Any
        ' BudgetSettings row linked to the category blocks deletion, and GetMessageForDel supplies
        ' the list of linked budget items shown in the warning.
        If lvExpenses.Visible Then
            Dim categoryID As Guid = CType(lv.SelectedItems(0).Tag, Guid)
            Dim budgetSettings As BudgetSettingsDS = BudgetSettingsBO.GetByCategoryID(categoryID)

            If 0 < budgetSettings.BudgetSettings.Count Then
                Alert.Warning(Me, "Вид расходов '" + lv.SelectedItems(0).Text + "' не может быть удален, т.к." + vbCrLf + _
                    "привязан к следующим статьям бюджета:" + vbCrLf & vbCrLf + BudgetSettingsBO.GetMessageForDel(budgetSettings))
                Return
            End If

        End If


        ' A group is deleted only when ItemListBO finds no items in it. The list is then rebuilt
        ' from the custom group query.
        If lvCustomGroupName.Visible Then
            Dim groupId As Guid = CType(lv.SelectedItems(0).Tag, Guid)
            Dim objectsID As ItemListDS = ItemListBO.GetAllByGroup(groupId)

            If objectsID.ItemList.Count > 0 Then
                Alert.Warning(Me, "Группа '" + lv.SelectedItems(0).Text + "' не может быть удалена. В одной из процедур зарегистрированы объекты имущества принадлежащие этой группе.")
                Return
            End If
            ItemGroupBO.Delete(CType(lv.SelectedItems(0).Tag, Guid))

            FillList(lv, ItemGroupBO.GetCustomGroupForPhysicList())
        End If

        ' Every path that reaches here with the group list hidden deletes an account category,
        ' then reloads that list by the same type code.
        If Not lvCustomGroupName.Visible Then
            AccountCategoryBO.Delete(CType(lv.SelectedItems(0).Tag, Guid))
            FillList(lv, AccountCategoryBO.GetByType(gid))
        End If

    End Sub

    ''' <summary>
    ''' With newElement True a record is created; otherwise the selected item is edited. nonVoting
    ''' is used only for commitments.
    ''' </summary>
    Private Sub AddLookup(ByVal lv As ListView, ByVal typeId As String, ByVal newElement As Boolean)
        If lv.SelectedItems.Count = 0 AndAlso Not newElement Then Return
        Dim caption As String = String.Empty
        Dim value As String = String.Empty
        Dim isCommitment As Boolean = (typeId = "C")
        Dim nonVoting As Boolean = False
        ' For a new item, the caption and the initial value are the same default text for that
        ' type. An unrecognised code leaves both empty.
        If newElement Then
            If isCommitment Then
                caption = "Новый вид обязательств"
                value = "Новый вид обязательств"
            Else
                Select Case typeId
                    Case "E"
                        caption = "Новый вид расходов"
                        value = "Новый вид расходов"
                    Case "I"
                        caption = "Новый источник поступлений"
                        value = "Новый источник поступлений"
                    Case "D"
                        caption = "Новая цель расходов"
                        value = "Новая цель расходов"
                    Case "P"
                        caption = "Новый вид документа"
                        value = "Новый вид документа"
                    Case "G"
                        caption = "Новая группа имущества гражданина"
                        value = "Новая группа имущества гражданина"
                End Select
            End If
        Else
            If isCommitment Then
                caption = "Вид обязательств"
                If isCommitment Then
                    ' Editing a commitment reads its stored non-voting flag, so the prompt starts
                    ' from the saved value.
                    nonVoting = CommitmentBO.IsNonVoting(CType(lv.SelectedItems(0).Tag, Guid))
                End If
            Else
                Select Case typeId
                    Case "E"
                        caption = "Вид расходов"
                    Case "I"
                        caption = "Источник поступлений"
                    Case "D"
                        caption = "Цель расходов"
                    Case "P"
                        caption = "Вид документа"
                    Case "G"
                        caption = "Группа"
                End Select
            End If
            ' The prompt starts from the item's current display text.
            value = lv.SelectedItems(0).Text

        End If
        ' The prompt receives the names of the other items. For example, when editing "B" in a
        ' list of A, B and C, lstNames becomes A and C, so the item's own name is not counted as a
        ' clash.
        Dim lstNames = New List(Of String)
        For Each item As ListViewItem In lv.Items
            lstNames.Add(item.Text)
        Next
        ' List.Remove drops only the first match. If two items share the name, one copy stays in
        ' lstNames.
        If Not newElement Then lstNames.Remove(value)

        ' When editing a commitment, nonVoting starts as the stored value; otherwise it
        ' starts as False. It is written to non_voting on save.
        value = FormPromptParam.Show(Me, caption, value, nonVoting, False, lstNames, isCommitment)

        ' An empty result from the prompt means nothing is saved, but the list is still reloaded
        ' below.
        If value <> String.Empty Then
            If newElement Then
                If isCommitment Then
                    Dim ds As New CommitmentDS
                    ' The new row comes from CommitmentBO and is added to the table before its
                    ' name and non_voting values are set through SetDbValue.
                    Dim dr As CommitmentDS.CommitmentRow = CommitmentBO.NewCommitmentRow(ds)
                    ds.Commitment.AddCommitmentRow(dr)
                    DBCommon.SetDbValue(dr, "commitment_name", value, DBCommon.DBTypeEnum.dbString)
                    DBCommon.SetDbValue(dr, "non_voting", nonVoting, DBCommon.DBTypeEnum.dbBoolean)
                    CommitmentBO.[Create](ds)
                Else
                    If typeId = "G" Then
                        ' New groups are always stored as custom personal property groups, with
                        ' group_type 0, kind 0 and showall False.
                        Dim ds As New ItemGroupDS
                        Dim dr As ItemGroupDS.ItemGroupRow = ItemGroupBO.NewItemGroupRow(ds)
                        ds.ItemGroup.AddItemGroupRow(dr)
                        dr.name = value
                        dr.is_personal_property_group = True
                        dr.group_type = 0
                        dr.iscustom = True
                        dr.kind = 0
                        dr.showall = False

                        ItemGroupBO.Create(ds)
                    Else
                        ' The remaining types are created by name and type letter, so the new
                        ' category appears under the same code in the reload.
                        AccountCategoryBO.Create(value, typeId)
                    End If

                End If
            Else
                If isCommitment Then
                    Dim id As Guid = CType(lv.SelectedItems(0).Tag, Guid)
                    ' The commitment is re-read by id and its first row is edited. Indexing row 0
                    ' throws if GetById returns no rows.
                    Dim ds As CommitmentDS = CommitmentBO.GetById(id)
                    Dim dr As CommitmentDS.CommitmentRow = ds.Commitment(0)
                    DBCommon.SetDbValue(dr, "commitment_name", value, DBCommon.DBTypeEnum.dbString)
                    DBCommon.SetDbValue(dr, "non_voting", nonVoting, DBCommon.DBTypeEnum.dbBoolean)

                    CommitmentBO.Update(ds)
                Else
                    If typeId = "G" Then
                        ' A group rename goes through PersonalPropertyController on the shared
                        ' connection and changes only Title.
                        Dim iId As Guid = CType(lv.SelectedItems(0).Tag, Guid)
                        Dim passportGroup As GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup
                        Dim provider As New GARTARO.PersonalProperty.Core.PersonalPropertyController(GALRIRIX.GARTARO.Data.DB.g_Connection)
                        passportGroup = provider.GetPersonalPropertyGroupById(iId)
                        passportGroup.Title = value
                        provider.UpdatePersonalPropertyGroup(passportGroup)
                    Else
                        ' A category update passes only the id and the new name, so the type code
                        ' is not changed.
                        AccountCategoryBO.Update(CType(lv.SelectedItems(0).Tag, Guid), value)
                    End If

                End If
            End If
        End If

        ' The list is reloaded on every path, including when the prompt was cancelled. Commitments
        ' use load_commitment, groups use the custom group query, and all other types reload by
        ' their type letter.
        If isCommitment Then
            load_commitment()
            Return
        ElseIf typeId = "G" Then
            FillList(lv, ItemGroupBO.GetCustomGroupForPhysicList())
        Else
            FillList(lv, AccountCategoryBO.GetByType(typeId))
        End If

    End Sub

#End Region


End Class
End Namespace
