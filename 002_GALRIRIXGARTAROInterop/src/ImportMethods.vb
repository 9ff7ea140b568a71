' Runs the spreadsheet import wizards for four kinds of Massa data: cash, debtor debt, VAT and
' estate objects. Each importer's Init builds an ImportSettingsMassa that names the object type, a
' home bound to the global connection and the current manproc_id, and a selection panel. Import
' then adds the common settings and shows the wizard. Each home only chooses which commit
' transaction CreateTransaction returns. The UC classes carry manproc_id into the wizard controls
' and swap some pickers for lookups into this application's contacts and item groups.
Imports System.Collections.Generic

Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Objects.Import.Massa
Imports GALRIRIX.Economic.Objects.Massa
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports System.Linq


Namespace GALRIRIX.GARTARO.Interop

#Region " Базовый импорт для объектов Массы "

  ''' <summary>
  ''' Базовый импорт для объектов Массы
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class ImportFromExcel

    ''' <summary>
    ''' метод инициализации настроек импорта
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Данном методе реализуется настраиваемое для раных объектов и партнеров поведение</remarks>
    Protected MustOverride Function Init() As ImportSettings

    ''' <summary>
    ''' метод вызова визарда импорта
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Данном методе реализуется настраиваемое в зависимости от импортируемого объекта создание визарда и задание начальных настроек импорта</remarks>
    Protected MustOverride Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult

    ''' <summary>
    ''' Set by Import before Init runs, so Init overrides can hand it to the home and selection
    ''' panel they create.
    ''' </summary>
    Protected _manproc_id As Guid

#Region " Конструкторы "

    ''' <summary>
    ''' Создает копию текущей конфигурации
    ''' </summary>
    ''' <param name="owner_form">Форма-владелец дочерних форм</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner_form As Form)
      _owner_form = owner_form
    End Sub

#End Region

#Region " Основные методы "

    Protected _owner_form As Form = Nothing

    ''' <summary>
    ''' Метод для запуска процесса Massa импорта
    ''' </summary>
    ''' <returns>Результат работы визарда (ок, отмена)</returns>
    ''' <remarks>Метод вызывается из кода импорта в приложения и для импорта визуальном задании настроек</remarks>
    Public Function Import(ByVal manproc_id As System.Guid) As System.Windows.Forms.DialogResult
      ' Order matters here. _manproc_id must be set before Init, and InitBaseSettings runs after
      ' Init so it keeps any help command Init already chose.
      _manproc_id = manproc_id
      Dim import_settings As ImportSettings = Init()
      InitBaseSettings(import_settings)
      Return ShowDialog(import_settings)
    End Function

    ''' <summary>
    ''' Процедура инициализации стандартных настроек импорта (Кнопка Помощь, полный путь к папке с настройками)
    ''' </summary>
    ''' <param name="import_settings">Параметры импорта</param>
    ''' <remarks></remarks>
    Protected Sub InitBaseSettings(ByVal import_settings As ImportSettings)
      import_settings.IsButtonHelpVisible = True
      import_settings.PathToDirectoryWithRecentSettings = GALRIRIX.GARTARO.Common.Settings.Instance.AImportSettingsPath
      ' Fills the help command only when Init left it empty. The debt, VAT and object importers
      ' keep their own help, while cash gets this default.
      If String.IsNullOrEmpty(import_settings.CmdButtonHelp) Then import_settings.CmdButtonHelp = "http://support.example/entries/45801743"
    End Sub

#End Region

  End Class

#End Region

#Region " Импортер Кассы "

  ''' <summary>
  ''' Импортер Денежных средств
  ''' </summary>
  ''' <remarks></remarks>
  Public Class ImportCash
    Inherits ImportFromExcel

#Region " Конструкторы "
    ''' <summary>
    ''' Создает копию текущей конфигурации
    ''' </summary>
    ''' <param name="owner_form">Форма-владелец дочерних форм</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner_form As Form)
      MyBase.New(owner_form)
    End Sub
#End Region


    ''' <summary>
    ''' Задание начальных настроек импорта ввиде настроек объектов массив Дебитор
    ''' </summary>
    ''' <remarks>Данен знания о настраиваемых объектах массы</remarks>
    Protected Overrides Function Init() As ImportSettings
      ' No CmdButtonHelp is set here, unlike the other importers, so InitBaseSettings supplies the
      ' default one.
      Return New ImportSettingsMassa(GetType(GALRIRIX.Economic.Objects.Massa.MassaCash)) With {
      .Home = New MassaCashHome(DBCommon.g_Connection, _manproc_id),
      .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
      .TitleWizard = "Импорт денежных средств"}
    End Function

#Region " Основные методы "

    Protected Overrides Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult
      ' Using disposes the wizard once the modal dialog closes; its DialogResult is returned
      ' unchanged.
      Using frm As New WizardForm(import_settings)
        Return frm.ShowDialog(_owner_form)
      End Using
    End Function

#End Region
  End Class


  ''' <summary>
  ''' Binds cash imports to MassaCashTransaction for the commit step.
  ''' </summary>
  Public Class MassaCashHome
    Inherits ObjectsHome

    Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid)
      MyBase.New(connection, manproc_id)
    End Sub

    Protected Overrides Function CreateTransaction(ByVal connection As DbConnection) As GALRIRIX.BLL.ITransaction
      Return New AccountTransactionCommit.MassaCashTransaction(Me, connection)
    End Function

  End Class


#End Region


#Region "Импорт ДебеторКи"
  Public Class UCMassaCash
    Inherits GALRIRIX.Economic.Objects.Massa.UCMassaCash

    Private _guid_manproc_id As Guid
    Public Property _manproc_id() As Guid
      Get
        Return _guid_manproc_id
      End Get
      Set(ByVal value As Guid)
        _guid_manproc_id = value
      End Set
    End Property

    Public Sub New(ByVal manproc_id As Guid)
      _manproc_id = manproc_id
    End Sub

    ''' <summary>
    ''' Offers a bank chosen from contacts filtered to banks. The returned UIParameter carries the
    ''' full name plus contact_id, which MassaCash.Bank stores as the row's bank. A cancelled lookup
    ''' falls back to the base picker.
    ''' </summary>
    Protected Overrides Function GetBank() As GALRIRIX.Economic.Import.UIParameter

      Const REPORT_NAME As String = "Выбор банка"
      Using formlookup As New UIBase.Lookup.StandartLookup.FormLookup(New UIBase.Lookup.LookupSettings(REPORT_NAME, New UIBase.Lookup.LookupFilter() {UIBase.Lookup.LFilters.ContactsBank}))
      If formlookup.ShowDialog = Windows.Forms.DialogResult.OK Then

        Dim srow As ContactDS.ContactRow = DirectCast(formlookup.MyState.SelectItem, ContactDS.ContactRow)
        Dim obj As New GALRIRIX.Economic.Import.UIParameter(srow.ContactFullName)
        obj.Id = srow.contact_id
        Return obj
      Else
        Return MyBase.GetBank()
      End If
      End Using
    End Function

  End Class

#End Region

#Region "Импорт Делкиторской задолженности"
#Region "Импорт "
  Public Class ImportDeptorsDebt
    Inherits ImportFromExcel

#Region " Конструкторы "
    ''' <summary>
    ''' Создает копию текущей конфигурации
    ''' </summary>
    ''' <param name="owner_form">Форма-владелец дочерних форм</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner_form As Form)
      MyBase.New(owner_form)
    End Sub
#End Region


    ''' <summary>
    ''' Задание начальных настроек импорта ввиде настроек объектов массив Дебитор
    ''' </summary>
    ''' <remarks>Данен знания о настраиваемых объектах массы</remarks>
    Protected Overrides Function Init() As ImportSettings
      ' Sets its own help command, which InitBaseSettings then leaves in place.
      Return New ImportSettingsMassa(GetType(GALRIRIX.Economic.Objects.Massa.MassaDeptorsDebt)) With {
        .Home = New MassaDeptorsDebtHome(DBCommon.g_Connection, _manproc_id),
        .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
        .TitleWizard = "Импорт дебиторской задолженности",
        .CmdButtonHelp = "http://support.example/entries/45868140"}
    End Function

#Region " Основные методы "

    Protected Overrides Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult
      Using frm As New WizardForm(import_settings)
        Return frm.ShowDialog(_owner_form)
      End Using
    End Function

#End Region
  End Class
#End Region


#Region "Home Дебиторки"

  ''' <summary>
  ''' Commits debt imports through DeptorsDebtTransaction, which writes ds_massa_deptors_debt rather
  ''' than ds_massa.
  ''' </summary>
  Public Class MassaDeptorsDebtHome
    Inherits ObjectsHome

    Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid)
      MyBase.New(connection, manproc_id)
    End Sub

    Protected Overrides Function CreateTransaction(ByVal connection As DbConnection) As GALRIRIX.BLL.ITransaction
      Return New AccountTransactionCommit.DeptorsDebtTransaction(Me, connection)
    End Function
  End Class

#End Region


#Region " Импортер Дебиторки"
  Public Class UCMassaDeptorsDebt
    Inherits GALRIRIX.Economic.Objects.Massa.UCMassaDeptorsDebt

    Private _guid_manproc_id As Guid
    Public Property _manproc_id() As Guid
      Get
        Return _guid_manproc_id
      End Get
      Set(ByVal value As Guid)
        _guid_manproc_id = value
      End Set
    End Property

    Public Sub New(ByVal manproc_id As Guid)
      _manproc_id = manproc_id
    End Sub

    ''' <summary>
    ''' Builds the debtor from the picked contact: its full name, plus a full-form address assembled
    ''' from the postcode, region, city and street fields. Any result other than OK falls back to
    ''' the base implementation.
    ''' </summary>
    Protected Overrides Function GetDebitor() As GALRIRIX.Economic.Objects.Massa.UIParameterDebitor
      Const REPORT_NAME As String = "Выбор дебитора"
      Dim formlookup As New UIBase.Lookup.StandartLookup.FormLookup(New UIBase.Lookup.LookupSettings(REPORT_NAME, New UIBase.Lookup.LookupFilter() {UIBase.Lookup.LSuiteFilters.ContactsAndChildren}))
      If formlookup.ShowDialog = Windows.Forms.DialogResult.OK Then
        Dim srow As ContactDS.ContactRow = DirectCast(formlookup.MyState.SelectItem, ContactDS.ContactRow)
        Dim name As String
        name = srow.ContactFullName
        Dim address As String
        address = StringUtils.Address(srow.post_index, srow.region1, srow.city, srow.a_address, StringUtils.AddressForm.Full)
        Dim NewDebitor As New UIParameterDebitor(name)
        NewDebitor.Address = address
        Return NewDebitor
      Else
        Return MyBase.GetDebitor()
      End If
    End Function
  End Class
#End Region
#End Region


#Region "ДебеторКА-"

  '—Возникал вопрос: зачем мне отдельно импорт?
  '—А затем, что так легче поддерживать этот ужас. 
  '—Если логика импорта изменится, значит добавим условие в зависимости от объекта и импортируемого объекта и реализация импорта на низком уровне унифицирована.

#Region "Импорт "
  Public Class ImportNDS
    Inherits ImportFromExcel

#Region " Конструкторы "
    ''' <summary>
    ''' Создает копию текущей конфигурации
    ''' </summary>
    ''' <param name="owner_form">Форма-владелец дочерних форм</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner_form As Form)
      MyBase.New(owner_form)
    End Sub
#End Region


    ''' <summary>
    ''' Задание начальных настроек импорта ввиде настроек объектов массив Дебитор
    ''' </summary>
    ''' <remarks>Данен знания о настраиваемых объектах массы</remarks>
    Protected Overrides Function Init() As ImportSettings
      Return New ImportSettingsMassa(GetType(GALRIRIX.Economic.Objects.Massa.MassaNDS)) With {
       .Home = New MassaNDSHome(DBCommon.g_Connection, _manproc_id),
       .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
       .TitleWizard = "Импорт НДС",
       .CmdButtonHelp = "http://support.example/entries/36183659"}
    End Function

#Region " Основные методы "

    Protected Overrides Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult
      Using frm As New WizardForm(import_settings)
        Return frm.ShowDialog(_owner_form)
      End Using
    End Function

#End Region
  End Class
#End Region

#Region "Home НДС"
  ''' <summary>
  ''' Commits VAT imports through MassaNDSTransaction, which stores them as item-list rows.
  ''' </summary>
  Public Class MassaNDSHome
    Inherits ObjectsHome

    Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid)
      MyBase.New(connection, manproc_id)
    End Sub

    Protected Overrides Function CreateTransaction(ByVal connection As DbConnection) As GALRIRIX.BLL.ITransaction
      Return New AccountTransactionCommit.MassaNDSTransaction(Me, connection)
    End Function
  End Class

#End Region

#Region "Импортер ндс"

  Public Class UCMassaNDS
    Inherits GALRIRIX.Economic.Objects.Massa.UCMassaNDS

    Private _guid_manproc_id As Guid
    Public Property _manproc_id() As Guid
      Get
        Return _guid_manproc_id
      End Get
      Set(ByVal value As Guid)
        _guid_manproc_id = value
      End Set
    End Property

    Public Sub New(ByVal manproc_id As Guid)
      MyBase.New()
      _manproc_id = manproc_id
    End Sub

  End Class
#End Region

#End Region

#Region "ObjectsKM"

#Region "Импорт"
  Public Class ImportObjectsKM
    Inherits ImportFromExcel

#Region " Конструкторы "
    ''' <summary>
    ''' Создает копию текущей конфигурации
    ''' </summary>
    ''' <param name="owner_form">Форма-владелец дочерних форм</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal owner_form As Form)
      MyBase.New(owner_form)
    End Sub
#End Region


    ''' <summary>
    ''' Задание начальных настроек импорта ввиде настроек объектов массив Дебитор
    ''' </summary>
    ''' <remarks>Данен знания о настраиваемых объектах массы</remarks>
    Protected Overrides Function Init() As ImportSettings
      ' Estate objects are typed as MassaObject and committed through ObjectsKMHome.
      Return New ImportSettingsMassa(GetType(GALRIRIX.Economic.Objects.Massa.MassaObject)) With {
       .Home = New ObjectsKMHome(DBCommon.g_Connection, _manproc_id),
       .SelectPanelItem = New MassaSelectPanelItem(_manproc_id),
       .TitleWizard = "Импорт объектов конкурсной массы",
       .CmdButtonHelp = "http://support.example/entries/36184099"}
    End Function

    Protected Overrides Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult
      Using frm As New WizardForm(import_settings)
        Return frm.ShowDialog(_owner_form)
      End Using
    End Function

  End Class

#End Region

#Region "Home kMImport"

#Region "ImportDataSetHomeData"

  ''' <summary>
  ''' Commits through ObjectsKMTransaction, the same item-list write that MassaNDSTransaction
  ''' performs.
  ''' </summary>
  Public Class ObjectsKMHome
    Inherits ObjectsHome

    Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid)
      MyBase.New(connection, manproc_id)
    End Sub

    Protected Overrides Function CreateTransaction(ByVal connection As DbConnection) As GALRIRIX.BLL.ITransaction
      Return New AccountTransactionCommit.ObjectsKMTransaction(Me, connection)
    End Function
  End Class

#End Region

#End Region

#Region "Импортер объектов конкурсной массы"
  Public Class UCMassaObject
    Inherits GALRIRIX.Economic.Objects.Massa.UCMassaObject

    Private _guid_manproc_id As Guid
    Public Property _manproc_id() As Guid
      Get
        Return _guid_manproc_id
      End Get
      Set(ByVal value As Guid)
        _guid_manproc_id = value
      End Set
    End Property

    Public Sub New(ByVal manproc_id As Guid)
      MyBase.New()
      _manproc_id = manproc_id
    End Sub

    ''' <summary>
    ''' Returns a two-level list for the group picker. Each root group (one with no parent that is
    ''' not among the four groups excluded by the filter) is followed by its direct children,
    ''' indented with five spaces. Roots are ordered by kind, report_order_by and group_id; children
    ''' by iscustom, group_id and report_order_by. Deeper levels are not listed.
    ''' </summary>
    Protected Overrides Function GetGroups() As Object()
      Dim mylist As New List(Of Economic.Import.UIParameter)

      Dim dt As ItemGroupDS = ItemGroupBO.GetList(_manproc_id)
      ' The first placeholder receives a literal group_id test and the other three receive system
      ' group ids, so four groups in all are excluded.
      Const ROOT_CONDITION As String = "parent_group_id Is Null And Not {0} And Not group_id='{1}' And Not group_id='{2}' And Not group_id='{3}'"
      Dim condition As String = String.Format(ROOT_CONDITION, "group_id = '00000001-0000-0000-0000-000000000000'", _
                                              DBCommon.GetGuid(DBCommon.SystemItemGroups.СергейМаксимыч), _
                                              DBCommon.GetGuid(DBCommon.SystemItemGroups.СпецОформления), _
                                              DBCommon.GetGuid(DBCommon.SystemItemGroups.СорокИDSerialNumber))

      For Each row As ItemGroupDS.ItemGroupRow In dt.ItemGroup.Select(condition, "kind, report_order_by, group_id ASC")

        ' Obj keeps the row itself because GetSubGroups casts it back to ItemGroupRow.
        mylist.Add(New Economic.Import.UIParameter(row.name) With {.Id = row.group_id, .Obj = row})
        Dim subcondition As String = String.Format("parent_group_id = '{0}'", row.group_id)

        For Each subrow As ItemGroupDS.ItemGroupRow In dt.ItemGroup.Select(subcondition, "iscustom ASC, group_id, report_order_by")
          Dim name As String = New String(" "c, 5) & subrow.name
          mylist.Add(New Economic.Import.UIParameter(name) With {.Id = subrow.group_id, .Obj = subrow})
        Next subrow

      Next row
      Return mylist.ToArray
    End Function

    ''' <summary>
    ''' Lists the asset tags of the chosen group, each labelled with its description attribute.
    ''' selected_group must be a UIParameter produced by GetGroups, with an ItemGroupRow in Obj.
    ''' </summary>
    Protected Overrides Function GetSubGroups(ByVal selected_group As Object) As Object()
      Dim groupParameter As Economic.Import.UIParameter = CType(selected_group, Economic.Import.UIParameter)
      Dim mytags As DBCommon.AssetsTag() = ItemGroupBO.GetContainsTag(CType(groupParameter.Obj, ItemGroupDS.ItemGroupRow))
      Dim mylist As New List(Of Economic.Import.UIParameter)

      For Each tag As DBCommon.AssetsTag In mytags
        Dim name As String = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(tag)
        Dim obj As Economic.Import.UIParameter = New Economic.Import.UIParameter(name) With {.Obj = tag}
        mylist.Add(obj)
      Next tag
      Return mylist.ToArray
    End Function
  End Class
#End Region
#End Region
End Namespace

Namespace AccountTransactionCommit
  ''' <summary>
  ''' Транзакция процесса работы c объектами Кон Массы
  ''' </summary>
  ''' <remarks></remarks>
  Friend Class ObjectsKMTransaction
    Inherits ObjectsTransactionBase

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)
      MyBase.New(home, connection)
    End Sub

    ''' <summary>
    ''' Item numbers are ensured on ds_massa before ItemListBO writes it within this transaction.
    ''' </summary>
    Protected Overrides Sub DoCommit()
      EnsureItemNumber()
      ItemListBO.Create(_home.ds_massa, _transaction)
    End Sub

  End Class
End Namespace
