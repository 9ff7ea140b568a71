' Prompts for the name of a new catalogue entry whose kind is picked by a one-letter type code.
' The constructor sets the window title from the code, loads the existing names of that kind into
' the prompt's list and prefills the text box with the title, showing the non-voting checkbox only
' when vis is True. After the form closes with OK and non-blank trimmed text, OnClosed creates the
' entry: a commitment for C, an item group for G, and an account category for any other code.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class NewKindDialog
    Inherits FormPromptParam
    Private ReadOnly type As String
    Public Sub New(ByVal type As String, ByVal vis As Boolean)
        MyBase.New
        Dim ls As List(Of String) = GetList(type)
        ' An unknown code leaves the title unchanged and on closing is treated as an account
        ' category type.
        Select Case type
            Case "C" 'обязательства
                MyBase.Text = "Новый вид обязательств"
            Case "E"
                MyBase.Text = "Новый вид расходов"
            Case "I"
                MyBase.Text = "Новый источник поступлений"
            Case "D"
                MyBase.Text = "Новая цель расходов"
            Case "P"
                MyBase.Text = "Новый вид документа"
            Case "G" 'добавление группы имущества
                Me.Text = "Новая группа имущества"
        End Select
        SetListValues(ls)
        Me.type = type
        txtParam.Text = Me.Text
        cbNonVoting.Visible = vis
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)

        If DialogResult = Windows.Forms.DialogResult.OK Then
            Dim param As String = txtParam.Text.Trim()
            ' Blank or whitespace-only input creates nothing, even on OK.
            If param <> String.Empty Then
                If type = "C" Then
                    Dim ds As New CommitmentDS()
                    Dim row As CommitmentDS.CommitmentRow = BO.CommitmentBO.NewCommitmentRow(ds)
                    ds.Commitment.AddCommitmentRow(row)
                    DBCommon.SetDbValue(row, "commitment_name", param, DBCommon.DBTypeEnum.VarChar)
                    ' The checkbox value is stored even when the checkbox was hidden.
                    DBCommon.SetDbValue(row, "non_voting", cbNonVoting.Checked, DBCommon.DBTypeEnum.Bit)
                    BO.CommitmentBO.Create(ds)
                ElseIf type = "G" Then 'добавление группы имущества
                    Dim dataGroup As New ItemGroupDS()
                    Dim rowGroup As ItemGroupDS.ItemGroupRow = BO.ItemGroupBO.NewItemGroupRow(dataGroup)
                    dataGroup.ItemGroup.AddItemGroupRow(rowGroup)
                    rowGroup.Name = param
                    ' Fixed flags for a user-added group; only the name comes from the user.
                    rowGroup.is_personal_property_group = True
                    rowGroup.group_type = 0
                    rowGroup.iscustom = True
                    rowGroup.kind = 0
                    rowGroup.showall = False
                    BO.ItemGroupBO.Create(dataGroup)
                Else
                    BO.AccountCategoryBO.Create(param, type)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Supplies existing names matching the branches in OnClosed: commitment names for C, custom
    ''' group names for G, otherwise category names of that type.
    ''' </summary>
    Private Shared Function GetList(ByVal type As String) As List(Of String)
        If type = "C" Then
            Dim ds As CommitmentDS = BO.CommitmentBO.GetAll()
            Return ds.Commitment.Select(Function(acR) acR.commitment_name).ToList()
        Else
            If type = "G" Then 'добавление группы имущества
                Return GetList(BO.ItemGroupBO.GetCustomGroupForPhysicList())
            Else
                Return GetList(BO.AccountCategoryBO.GetByType(type))
            End If
        End If
    End Function
    Private Shared Function GetList(ByVal accounts As AccountDS) As List(Of String)
        Return accounts.AccountCategory.Select(Function(x) x.category_name).ToList()
    End Function

    Private Shared Function GetList(ByVal groups As ItemGroupDS) As List(Of String)
        Return groups.ItemGroup.Select(Function(x) x.Name).ToList()
    End Function
End Class
End Namespace
