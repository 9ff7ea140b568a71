' Edits a group's name, asset type and parent group. The type combo holds the two AssetsTypeItem
' entries added in the constructor. Choosing one refilters a DataView over the project's parent
' groups, so the parent combo offers only matching top-level groups. Every input change reruns
' ValidateInput, which enables or disables OK. LoadGroup fills the form from an existing row, and
' callers read the result through GroupName, ParentGroup and Kind.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Partial Public Class ItemGroupPropertiesForm

#Region " Windows Form Designer generated code "

    Dim m_ItemGroups As ItemGroupDS
    Dim ItemTypesAssertPrev As AssetsTypeItem
    ''' <summary>
    ''' Holds the group type of the row given to LoadGroup. The value -1 means no row was loaded,
    ''' and FilterAssetGroups then leaves out its group_type clause.
    ''' </summary>
    Dim m_GropTypePrev As Integer = -1

    Public Sub New(ByVal projectId As Guid)
        MyBase.New()

        InitializeComponent()
        Me.FillCmb_TypeAssets()
        With Me
            ' Add any constructor code after InitializeComponent call
            m_ItemGroups = BO.ItemGroupBO.GetAllParentGroup(projectId)
            .ComboBoxAssetGroup.DisplayMember = "name"
            ' ValueMember lets LoadGroup pick the parent by setting SelectedValue to a group id.
            .ComboBoxAssetGroup.ValueMember = "group_id"
        End With

        GoogleAnalytics.Instance.SendScreen(Text)

    End Sub

#End Region
#Region "Validation"

    Private Function ValidateInput() As Boolean

        ' Each check below reports to this one context, and its Validated result decides whether
        ' OK is enabled.
        Dim vc As GALRIRIX.GARTARO.Common.Validation.ValidationContext = New GALRIRIX.GARTARO.Common.Validation.ValidationContext(Me.tipValidation)

        vc.ValidateRequired(txtGroupName, -1, False)

        With Me
            Me.pvAssetGroup.ControlValidate(vc.ValidateListControlSelection(.ComboBoxAssetGroup))
            Me.pvTypeAsset.ControlValidate(vc.ValidateListControlSelection(.ComboBoxTypeAssert))

        End With

        Return vc.Validated

    End Function

    Private Sub ComboBoxTypeAssert_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTypeAssert.SelectedIndexChanged
        Me.FilterAssetGroups()
        ' The parent list is only filtered once a type is chosen, so the parent combo stays
        ' disabled while SelectedIndex is -1.
        Me.ComboBoxAssetGroup.Enabled = (Me.ComboBoxTypeAssert.SelectedIndex >= 0)
        Me.btnOk.Enabled = Me.ValidateInput()
    End Sub

    Private Sub Input_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxAssetGroup.SelectedIndexChanged, txtGroupName.TextChanged
        Me.btnOk.Enabled = Me.ValidateInput()
    End Sub

#End Region

#Region " Методы "

    ''' <summary>
    ''' Изменить название группы
    ''' </summary>
    ''' <param name="newItemGroup"></param>
    Public Sub LoadGroup(ByVal newItemGroup As ItemGroupDS.ItemGroupRow)

        txtGroupName.Text = newItemGroup.name
        ' This must be set before the type loop. Selecting an item raises SelectedIndexChanged,
        ' which runs FilterAssetGroups, and that method reads this value for its group_type
        ' clause.
        m_GropTypePrev = newItemGroup.group_type
        Me.Text = String.Format("Свойства группы — {0}", newItemGroup.name)
        Dim myAssetType As AssetsTypeItem
        For Each myAssetType In ComboBoxTypeAssert.Items
            ' The kind is matched by the enum's integer value. If neither entry matches, no type
            ' is selected and the parent combo never gets a data source.
            If CInt(myAssetType.Value) = newItemGroup.kind Then
                ComboBoxTypeAssert.SelectedItem = myAssetType
                Exit For
            End If
        Next
        ' Must follow the type selection, because FilterAssetGroups clears the parent selection. A
        ' group with no parent yet (each one the lookups make) leaves it empty.
        If Not newItemGroup.Isparent_group_idNull() Then Me.ComboBoxAssetGroup.SelectedValue = newItemGroup.parent_group_id

    End Sub

    Private Sub FillCmb_TypeAssets()
        Me.ComboBoxTypeAssert.Items.Add(New AssetsTypeItem(DBCommon.AssetsType.InOper))
        Me.ComboBoxTypeAssert.Items.Add(New AssetsTypeItem(DBCommon.AssetsType.Cur))
    End Sub

    Private Sub FilterAssetGroups()

        Dim sbr As StringBuilder = New StringBuilder()

        ' Compares by reference against the last entry handled. Reselecting the same entry returns
        ' early, without refiltering or clearing the parent selection.
        If DirectCast(Me.ComboBoxTypeAssert.SelectedItem, AssetsTypeItem) Is ItemTypesAssertPrev Then Exit Sub
        ItemTypesAssertPrev = DirectCast(Me.ComboBoxTypeAssert.SelectedItem, AssetsTypeItem)

        Const constItemGroupOther As String = "group_id = '00000001-0000-0000-0000-000000000000'"

        ' Example: with InOper chosen and m_GropTypePrev 3, only these rows are kept. They are not
        ' the fixed constant group, have no parent, are not custom, have a kind equal to InOper's
        ' integer, are not the RentedAssets system group, and have group_type 3.
        sbr.Append(String.Format("NOT {0} and parent_group_id Is Null and iscustom = 0 and ", constItemGroupOther))
        sbr.AppendFormat("kind = {0} ", CType(ItemTypesAssertPrev.Value, Integer))
        sbr.AppendFormat("AND not group_id = '{0}' ", DBCommon.GetGuid(DBCommon.SystemItemGroups.RentedAssets))

        If m_GropTypePrev >= 0 Then sbr.AppendFormat("AND group_type = {0}", m_GropTypePrev)

        ' The view is bound only once, sorted by report_order_by and then group_id. Later calls
        ' only replace its RowFilter.
        If Me.ComboBoxAssetGroup.DataSource Is Nothing Then
            CType(m_ItemGroups.ItemGroup, DataTable).DefaultView.Sort = "report_order_by, group_id ASC"
            Me.ComboBoxAssetGroup.DataSource = CType(m_ItemGroups.ItemGroup, DataTable).DefaultView
        End If
        CType(Me.ComboBoxAssetGroup.DataSource, DataView).RowFilter = sbr.ToString
        Me.ComboBoxAssetGroup.Update()
        ' Clears the parent after every refilter, so a parent from the previous type cannot stay
        ' selected. ValidateInput then fails until a new parent is picked.
        Me.ComboBoxAssetGroup.SelectedIndex = -1

    End Sub

#End Region

#Region " Properti "

    Public ReadOnly Property GroupName() As String
        Get
            Return Me.txtGroupName.Text
        End Get
    End Property

    Public ReadOnly Property ParentGroup() As GALRIRIX.GARTARO.Data.ItemGroupDS.ItemGroupRow
        Get
            ' Valid only while a parent is selected. With none selected, SelectedItem is Nothing
            ' and the cast fails; ValidateInput keeps OK disabled in that state.
            Return CType(CType(Me.ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)
        End Get
    End Property

    Public ReadOnly Property Kind() As GALRIRIX.GARTARO.Data.DBCommon.AssetsType
        Get
            ' Likewise requires a selected type; with none, the cast of Nothing fails.
            Return CType(Me.ComboBoxTypeAssert.SelectedItem, AssetsTypeItem).Value
        End Get
    End Property

#End Region

    Private Sub FrmItemGroupPropertyLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Me.tabMain.Visible = True
        ' Validates once on load, so OK matches whatever the inputs hold when the form appears.
        Me.btnOk.Enabled = Me.ValidateInput()
        Me.btnOk.Select()

        ' The two validation markers are shown only when GetWindowsVersion returns 9.
        If WinVersion.GetWindowsVersion = 9 Then
            Me.pvTypeAsset.Visible = True
            Me.pvAssetGroup.Visible = True
        End If

    End Sub

End Class

''' <summary>
''' A combo box entry for an asset type. ToString supplies the label: InOper gets InOper_As, and any
''' other value gets Cur_As.
''' </summary>
Public Class AssetsTypeItem

    Private m_Value As DBCommon.AssetsType
    Private Const InOper_As As String = "Внеоборотные активы"
    Private Const Cur_As As String = "Оборотные активы"

    Public Sub New(ByVal value As DBCommon.AssetsType)
        m_Value = value
    End Sub
    Public ReadOnly Property Value() As DBCommon.AssetsType
        Get
            Return m_Value
        End Get

    End Property

    Public Overrides Function ToString() As String
        If m_Value = DBCommon.AssetsType.InOper Then Return InOper_As Else Return Cur_As
    End Function
End Class

End Namespace
