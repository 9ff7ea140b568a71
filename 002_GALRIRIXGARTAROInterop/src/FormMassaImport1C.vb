' A Windows Forms dialog that gathers the settings for one 1C import: a date, the kind of estate
' data, an analytic asset group and a 1C group. Choosing a kind runs FillAssetGroup, which narrows
' the group tree loaded in the constructor to one system group and its children. The 1C group list
' is enabled only for OS. Every change to an input re-runs IsValidatedInputData to enable or
' disable OK. Fill1cGroup supplies the 1C list, EndCalculatedРеriod sets the upper date limit, and
' the public functions return the selections.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop
Public Class FormMassaImport1C

    Public Sub New(ByVal ManProcID As Guid)
        ' Chains to the main constructor with today's date as the default date.
        MyClass.New(Date.Now, ManProcID)
    End Sub

    Public Sub New(ByVal DeffaultDate As Date, ByVal ManProcID As Guid)

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' The tree is loaded once; FillAssetGroup later only re-filters its DefaultView.
        _itemGroupDs = BO.ItemGroupBO.GetGroupTree(ManProcID)
        txtDate.Text = DeffaultDate.ToShortDateString
    End Sub

    Private _itemgroupRow As ItemGroupDS.ItemGroupRow
    Private _endCalculatedPeriod As Date
    Private _endCalculatedPeriodmessAlt As String
    Private _itemGroupDs As ItemGroupDS
    ''' <summary>
    ''' Starts as None, which is also what TypeKmForImport returns with no selection, so a
    ''' FillAssetGroup call before any kind is chosen returns without changes.
    ''' </summary>
    Private _typeKMLast As GALRIRIX.KmImport.typeKM = GALRIRIX.KmImport.typeKM.None

#Region " Methods "

    ''' <summary>
    ''' Runs every check, so all failing controls are flagged together. The maximum date is checked
    ''' only when a date is present.
    ''' </summary>
    Private Function IsValidatedInputData() As Boolean
        Dim _validationContext As New Validation.ValidationContext(tipValidation)
        If _validationContext.ValidateRequired(txtDate, -1) Then
            _validationContext.ValidateDateMax(txtDate, _endCalculatedPeriod, _endCalculatedPeriodmessAlt)
        End If
        _validationContext.ValidateListControlSelection(ComboBoxAssetGroup)
        _validationContext.ValidateListControlSelection(ComboBoxKmImport)
        _validationContext.ValidateListControlSelection(ComboBox1cGroup)
        Return _validationContext.Validated
    End Function

    Private Sub ComboBoxKmImport_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ComboBoxKmImport.SelectedIndexChanged
        FillAssetGroup()
        ' Must run after FillAssetGroup, which updates _typeKMLast; the 1C group list is enabled
        ' only for OS.
        ComboBox1cGroup.Enabled = _typeKMLast = GALRIRIX.KmImport.typeKM.OS
        btnOk.Enabled = IsValidatedInputData()
    End Sub

    Private Sub ComboBoxAssetGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboBoxAssetGroup.SelectedIndexChanged, ComboBox1cGroup.SelectedIndexChanged, txtDate.TextChanged
        btnOk.Enabled = IsValidatedInputData()
    End Sub

    ''' <summary>
    ''' Items are added as given; SelectItem1cGroup later casts them to GALRIRIX.KmImport.IEnumItem.
    ''' </summary>
    Public Sub Fill1cGroup(ByVal groups As IList)
        ComboBox1cGroup.Items.Clear()
        For Each group As Object In groups
            ComboBox1cGroup.Items.Add(group)
        Next
    End Sub

    Public Sub FillAssetGroup()
        ' Repeating the same kind returns early, so the user's asset selection is kept.
        If _typeKMLast = TypeKmForImport() Then Return
        _typeKMLast = TypeKmForImport()
        Dim systemItemGroups As GARTARO.Data.DBCommon.SystemItemGroups
        ' Maps each import kind to the system group whose subtree is offered.
        Select Case _typeKMLast
            Case GALRIRIX.KmImport.typeKM.Material
                systemItemGroups = Data.DBCommon.SystemItemGroups.vn
            Case GALRIRIX.KmImport.typeKM.OS
                systemItemGroups = Data.DBCommon.SystemItemGroups.matAssets
            Case GALRIRIX.KmImport.typeKM.Money
                systemItemGroups = Data.DBCommon.SystemItemGroups.money
            Case GALRIRIX.KmImport.typeKM.WorkInProcess
                systemItemGroups = Data.DBCommon.SystemItemGroups.tmcConstruction
            Case GALRIRIX.KmImport.typeKM.NDS
                systemItemGroups = Data.DBCommon.SystemItemGroups.nds
            ' For DebtorDepts or None the asset list is disabled, and the EnabledChanged handler then
            ' clears its selection.
            Case Else
                ComboBoxAssetGroup.Enabled = False
                Return
        End Select

        ' Binding happens once, with DisplayMember and ValueMember set before DataSource; later
        ' calls only change the filter and sort of the same view.
        If ComboBoxAssetGroup.DataSource Is Nothing Then
            ComboBoxAssetGroup.DisplayMember = "name"
            ComboBoxAssetGroup.ValueMember = "group_id"
            ComboBoxAssetGroup.DataSource = _itemGroupDs.ItemGroup.DefaultView
        End If

        ' Keeps the system group row and its direct children. For a system GUID G, rows with
        ' group_id G or parent_group_id G remain.
        CType(ComboBoxAssetGroup.DataSource, DataView).RowFilter _
            = String.Format("group_id = '{0}' OR parent_group_id = '{0}'", _
                 Data.DBCommon.GetGuid(systemItemGroups))
        CType(ComboBoxAssetGroup.DataSource, DataView).Sort = "report_order_by"
        ComboBoxAssetGroup.Enabled = True
        ' A single match is selected automatically. Otherwise the selection is cleared, so
        ' validation fails until the user picks a group.
        If ComboBoxAssetGroup.Items.Count = 1 Then
            ComboBoxAssetGroup.SelectedIndex = 0
        Else
            ComboBoxAssetGroup.SelectedIndex = -1
        End If
    End Sub

    Private Sub ComboBoxAssetGroup_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ComboBoxAssetGroup.EnabledChanged, ComboBox1cGroup.EnabledChanged
        ' A disabled list loses its selection, so stale choices are neither read nor validated.
        If Not DirectCast(sender, Control).Enabled Then
            DirectCast(sender, ListControl).SelectedIndex = -1
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Дата до которой расчитаны бухгалтерские итоги
    ''' </summary>
    Public Property EndCalculatedРеriod() As Date
        Get
            Return _endCalculatedPeriod
        End Get
        Set(ByVal Value As Date)
            _endCalculatedPeriod = Value
            ' The message is built when the property is set, so it always shows the current limit.
            _endCalculatedPeriodmessAlt = _
                String.Format("Бухгалтерские итоги рассчитаны до {0}. На указанную дату бухгалтерские" & _
                              " итоги не рассчитаны!", _endCalculatedPeriod.ToShortDateString)
            ' Re-validates against the new limit. The result is not assigned to btnOk here.
            IsValidatedInputData()
        End Set
    End Property

    ''' <summary>
    ''' Вид конкурсной массы(загружаемые данные)
    ''' </summary>
    Public Function TypeKmForImport() As GALRIRIX.KmImport.typeKM
        Dim importKm As GALRIRIX.KmImport.typeKM
        ' Text that matches none of the cases returns the enum's default value.
        If ComboBoxKmImport.SelectedIndex < 0 Then Return GALRIRIX.KmImport.typeKM.None
        Select Case CStr(ComboBoxKmImport.SelectedItem)
            Case "Основные средства"
                importKm = GALRIRIX.KmImport.typeKM.OS
            Case "Незавершенное строительство"
                importKm = GALRIRIX.KmImport.typeKM.WorkInProcess
            Case "Материалы"
                importKm = GALRIRIX.KmImport.typeKM.Material
            Case "Денежные средства"
                importKm = GALRIRIX.KmImport.typeKM.Money
            Case "Дебиторская задолженность"
                importKm = GALRIRIX.KmImport.typeKM.DebtorDepts
            Case "НДС (Налог на добавленную стоимость)"
                importKm = GALRIRIX.KmImport.typeKM.NDS
        End Select
        Return importKm
    End Function

    ''' <summary>
    ''' Выбраная группа в 1С для импорта
    ''' </summary>
    Public Function SelectItem1cGroup() As GALRIRIX.KmImport.IEnumItem
        ' Returns Nothing when no item is selected. An item that does not implement IEnumItem
        ' makes DirectCast throw.
        Return DirectCast(ComboBox1cGroup.SelectedItem, GALRIRIX.KmImport.IEnumItem)
    End Function

    ''' <summary>
    ''' Выбраная аналитической группа 
    ''' </summary>
    Public Function SelectItemAssistantGroup() As ItemGroupDS.ItemGroupRow
        ' Returns Nothing while the list is disabled, which is the case for DebtorDepts and for no
        ' kind.
        If Not ComboBoxAssetGroup.Enabled Then Return Nothing
        Return DirectCast(CType(ComboBoxAssetGroup.SelectedItem, DataRowView).Row, ItemGroupDS.ItemGroupRow)
    End Function

    ''' <summary>
    ''' Выбраная дата расчета до которой импортируются данные 
    ''' </summary>
    Public Function SelectDate() As Date
        Dim date1C As Date
        ' Accepts day.month.year with a two- or four-digit year, such as "5.3.2024" or "05.03.24".
        ' Any other text throws FormatException.
        date1C = Date.ParseExact(txtDate.Text, New String() {"d.M.yyyy", "d.M.yy"}, _
             System.Threading.Thread.CurrentThread.CurrentCulture, _
             Globalization.DateTimeStyles.None)
        Return date1C
    End Function
#End Region
End Class
End Namespace
