' Holds the view models for the navigation sections and their menu items. GARTAROSection groups a
' command with actions, subdivision groups and two filter groups, and its subclasses differ only
' in the rule behind IsVisible. Filter lists and current-filter choices come from the GartaroState
' of GARTAROBaseController.Instance, which must be a MainMenuController. Refresh announces the
' section's properties first and then has each child item announce its own IsCurrent.
' SectionImages resolves three image templates per section from a shared resource dictionary.
Imports System.Linq
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
''' <summary>
''' Most properties are computed from the controller's GARTAROState on every read and raise nothing by
''' themselves. Call Refresh after the state changes.
''' </summary>
Public Class GARTAROSection
    Inherits NotifyPropertyChanged
    Public ImageBackground As String

    Public Property Name As String
    Public Property Command As String
    ''' <summary>
    ''' Not set by the constructor; stays Nothing until a caller assigns a SectionImages.
    ''' </summary>
    Public Property Images As SectionImages

    ''' <summary>
    ''' Группы подразделов
    ''' </summary>
    Public Property ActionSubdivision As ActionSubdivisionSimple()

    ''' <summary>
    ''' Действия
    ''' </summary>
    Public Property Actions As ActionSimple() = New ActionSimple() {}

    ''' <summary>
    ''' Фильтры
    ''' </summary>
    Private _filters As FilterSimple() = New FilterSimple() {}
    Public ReadOnly Property Filters As FilterSimple()
        Get
            ' A missing link in the state chain, or a hidden first filter group, gives an empty
            ' array, so in those cases the section shows no first-group filters.
            If GARTAROState Is Nothing OrElse GARTAROState.ContentView Is Nothing OrElse GARTAROState.ContentView.ContentViewState Is Nothing OrElse Not GARTAROState.ContentView.ContentViewState.IsFirstFilterVisible Then
                Return New FilterSimple() {}
            Else
                Return GARTAROState.ContentView.ContentViewState.Filters
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentFilter As UIActionBase
        Get
            ' Picks the first filter whose IsCurrent is True. When none is, it returns a
            ' placeholder built through FilterSimple(name), so the placeholder is named "–" and
            ' its command is "Filter.–".
            Return If(Filters.FirstOrDefault(Function(filter) filter.IsCurrent), New FilterSimple("–"))
        End Get
    End Property

    ''' <summary>
    ''' Вторая группа фильтров
    ''' </summary>
    Private _secondfilters As FilterSimple()
    Public ReadOnly Property SecondFilters As FilterSimple()
        Get
            ' Unlike Filters, there is no IsFirstFilterVisible check: the second group is returned
            ' whenever the state chain exists.
            If GARTAROState Is Nothing OrElse GARTAROState.ContentView Is Nothing OrElse GARTAROState.ContentView.ContentViewState Is Nothing Then
                Return New FilterSimple() {}
            Else
                Return GARTAROState.ContentView.ContentViewState.SecondFilters
            End If
        End Get
    End Property
    Public ReadOnly Property CurrentSecondFilter As UIActionBase
        Get
            ' Same rule as CurrentFilter, applied to the second group. The placeholder is still a
            ' plain FilterSimple, so its command is "Filter.–", not "SecondFilter.–".
            Return If(SecondFilters.FirstOrDefault(Function(filter) filter.IsCurrent), New FilterSimple("–"))
        End Get
    End Property

    ''' <summary>
    ''' Существует подраздел?
    ''' </summary>
    Public ReadOnly Property ExistSubSection As Boolean
        Get
            Return ExistActions OrElse ExistFilters OrElse ExistSubdivision
        End Get
    End Property

    Public ReadOnly Property ExistActions As Boolean
        Get
            ' Visibility is a Shared field of ActionSimple, so setting it to False makes this
            ' False in every section at once.
            Return Not (Actions Is Nothing) AndAlso Actions.Length > 0 AndAlso ActionSimple.Visibility
        End Get
    End Property

    ''' <summary>
    ''' Существует фильтр?
    ''' </summary>
    Public ReadOnly Property ExistFilters As Boolean
        Get

            Return ExistFirstFilters OrElse ExistSecondFilters

        End Get
    End Property
    Public ReadOnly Property ExistFirstFilters As Boolean
        Get
            ' Unlike Filters, this reads GARTAROState.ContentView without checking GARTAROState
            ' for Nothing, so the controller's state must exist when this is read.
            If Not IsNothing(GARTAROState.ContentView) AndAlso Not IsNothing(GARTAROState.ContentView.ContentViewState) Then
                Return GARTAROState.ContentView.ContentViewState.IsFirstFilterVisible AndAlso Not (Filters Is Nothing) AndAlso Filters.Length > 0
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Существует подразделение?
    ''' </summary>
    Public ReadOnly Property ExistSubdivision As Boolean
        Get
            ' _actionSubdivision is the backing field VB generates for the ActionSubdivision
            ' auto-property (identifiers are case-insensitive). Nothing and an empty array both
            ' count as no subdivision.
            If (IsNothing(Me._actionSubdivision)) Then
                Return False
            Else
                Return Me._actionSubdivision.Length > 0
            End If

        End Get
    End Property

    Public ReadOnly Property ExistSecondFilters As Boolean
        Get
            ' No visibility flag applies to the second group, so it counts as present whenever the
            ' state holds at least one second filter.
            Return Not (SecondFilters Is Nothing) AndAlso SecondFilters.Length > 0
        End Get
    End Property

    ''' <summary>
    ''' Является текущим ли данный раздел
    ''' </summary>
    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' Command is compared with the string SectionCatalog.GetSectionName returns for the
            ' state's current section, not with the raw section value.
            Return Command = CurrentSection
        End Get
    End Property

    Public Overridable ReadOnly Property IsVisible As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Constructors"

    Public Sub New(name As String, command As String, ImageBackground As String)
        Me.Name = name
        Me.Command = command
        Me.ImageBackground = ImageBackground
    End Sub

#End Region

#Region "Методы"

    ''' <summary>
    ''' Notifications go out first so bindings re-read the computed properties, and then each child
    ''' item's Execute runs. In ActionSimple and FilterSimple, Execute only raises IsCurrent.
    ''' </summary>
    Public Sub Refresh()
        OnPropertyChanged("IsCurrent")
        OnPropertyChanged("IsVisible")
        OnPropertyChanged("ExistActions")
        OnPropertyChanged("ExistFilters")
        OnPropertyChanged("ExistSubSection")
        OnPropertyChanged("CurrentFilter")
        OnPropertyChanged("ExistFirstFilters")
        OnPropertyChanged("Filters")
        OnPropertyChanged("CurrentSecondFilter")
        OnPropertyChanged("SecondFilters")
        OnPropertyChanged("ExistSecondFilters")
        OnPropertyChanged("ExistSubdivision")
        OnPropertyChanged("ShowAction")


        If Not Actions Is Nothing Then
            For Each item In Actions
                item.Execute()
            Next
        End If

        If Not ActionSubdivision Is Nothing Then
            For Each item In ActionSubdivision
                item.Execute()
            Next
        End If

        ' Filters and SecondFilters are read again from the state here, so the items refreshed are
        ' whatever the state holds now. A hidden first group yields an empty array and no calls.
        If Not Filters Is Nothing Then
            For Each item In Filters
                item.Execute()
            Next
        End If

        If Not SecondFilters Is Nothing Then
            For Each item In SecondFilters
                item.Execute()
            Next
        End If

    End Sub

#End Region

#Region "Свойства"

    Protected ReadOnly Property GARTAROState As CreditorClaims.GartaroState
        Get
            ' DirectCast throws InvalidCastException if the controller instance is not a
            ' MainMenuController; ActionSimple and FilterSimple repeat the same lookup.
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Private ReadOnly Property CurrentSection As String
        Get
            Return SectionCatalog.GetSectionName(GARTAROState.CurrentSection)
        End Get
    End Property

#End Region
End Class

''' <summary>
''' Секция, открывающая в форме "Строителя"
''' </summary>
Public Class GARTAROSectionBuilder
    Inherits GARTAROSection

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            ' Shown only while the state marks the current deptor as a builder deptor.
            Return GARTAROState.IsBuilderDeptor
        End Get
    End Property

End Class

''' <summary>
''' Секция, которая существует только у юридических лиц
''' </summary>
Public Class GARTAROSectionNotPhysical
    Inherits GARTAROSection

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            Return Not GARTAROState.IsPhysicalDeptor
        End Get
    End Property

End Class

Public Class GARTAROSectionNotMaxDeptor
    Inherits GARTAROSection

    Public Sub New(name As String, command As String, imageBackground As String)
        MyBase.New(name, command, imageBackground)
    End Sub

    Public Overrides ReadOnly Property IsVisible As Boolean
        Get
            ' Shown only when MaxDeptors in the pending startup configuration is exactly 0; any
            ' other value hides the section.
            Return StartupModule.PendingConfig.MaxDeptors = 0
        End Get
    End Property

End Class

Public Class ActionSimple
    Inherits UIActionBase
    ''' <summary>
    ''' Shared by every ActionSimple instance; GARTAROSection.ExistActions reads it to hide all
    ''' actions at once.
    ''' </summary>
    Public Shared Visibility As Boolean = True
    Private _show As Boolean = True

    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' Compares Command with GARTAROState.CurrentSection directly, while GARTAROSection.IsCurrent
            ' first maps it through SectionCatalog.GetSectionName.
            Return Command = GARTAROState.CurrentSection
        End Get
    End Property

    Protected ReadOnly Property GARTAROState As CreditorClaims.GartaroState
        Get
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Public Sub New(value As GALRIRIX.Common.UI.Base.Action)
        MyBase.New(value.Title, value.Command)
    End Sub

    Public Sub New(name As String, command As String)
        MyBase.New(name, command)
    End Sub

    Public Overrides Sub Execute()
        ' Only re-announces IsCurrent, so a binding re-evaluates it after the current section
        ' changes; GARTAROSection.Refresh calls this for each action.
        OnPropertyChanged("IsCurrent")
    End Sub

    Public Property ShowAction As Boolean
        Get
            Return _show
        End Get
        Set(value As Boolean)
            _show = value
            OnPropertyChanged("ShowAction")
        End Set
    End Property

End Class

Public Class ActionSubdivisionSimple
    Inherits ActionSimple

    Public Sub New(value As GALRIRIX.Common.UI.Base.Action)
        MyBase.New(value)
    End Sub

End Class

Public Class SecondFilterSimple
    Inherits FilterSimple

    Public Sub New(name As String)
        ' The command gets a "SecondFilter." prefix, so a filter named Open issues
        ' "SecondFilter.Open" rather than the first group's "Filter.Open".
        MyBase.New(name, "SecondFilter." & name)
    End Sub
    Protected Overrides ReadOnly Property CurrentFilter As NamedCustomDBFilter
        Get
            ' Same guards as the base property, but it takes the Second part of the state's
            ' current filter, so the inherited IsCurrent matches against the second group's
            ' selection.
            Return If(GARTAROState Is Nothing OrElse GARTAROState.ContentView Is Nothing OrElse GARTAROState.ContentView.ContentViewState Is Nothing, _
                      Nothing,
                      GARTAROState.ContentView.ContentViewState.CurrentFilter.Second)
        End Get
    End Property

End Class

Public Class FilterSimple
    Inherits UIActionBase

    Public ReadOnly Property IsCurrent As Boolean
        Get
            ' With no current filter, nothing is current. Otherwise the match is by Title against
            ' the current filter's Name, so two items with the same title in one group are both
            ' current.
            Return If(CurrentFilter Is Nothing, False, Title = CurrentFilter.Name)
        End Get
    End Property

    Protected Overridable ReadOnly Property CurrentFilter As NamedCustomDBFilter
        Get
            Return If(GARTAROState Is Nothing OrElse GARTAROState.ContentView Is Nothing OrElse GARTAROState.ContentView.ContentViewState Is Nothing, _
                      Nothing,
                      GARTAROState.ContentView.ContentViewState.CurrentFilter.First)
        End Get
    End Property

    Protected ReadOnly Property GARTAROState As CreditorClaims.GartaroState
        Get
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Public Sub New(name As String)
        ' A bare name gets a "Filter." prefix: name Active gives command "Filter.Active".
        Me.New(name, "Filter." & name)
    End Sub

    Public Sub New(name As String, command As String)
        MyBase.New(name, command)
    End Sub

    Public Overrides Sub Execute()
        OnPropertyChanged("IsCurrent")
    End Sub

End Class

Public Class FilterSimpleEmpty
    Inherits FilterSimple

    Public Sub New()
        MyBase.New("", "")
    End Sub

End Class

Public Class FilterSimpleNew
    Inherits FilterSimple

    Public Sub New()
        MyBase.New("Новый фильтр", "FilterEditor")
    End Sub

End Class

Public Class SectionImages

#Region "Поля шаблонов изображения"

    Dim _res_name_no_active As String

    Dim _res_name_active As String

    Dim _res_name_hover As String

    Private _imgNoActive As System.Windows.Controls.ControlTemplate

    Private _imgActive As System.Windows.Controls.ControlTemplate

    Private _imgHover As System.Windows.Controls.ControlTemplate

#End Region

#Region "Конструкторы"

    Public Sub New(ByVal res_key_prefix As String)
        MyBase.New()
        ' The three resource keys share the prefix: prefix Debts gives Img_Debts, Img_DebtsActive
        ' and Img_DebtsHover.
        _res_name_no_active = String.Format("Img_{0}", res_key_prefix)
        _res_name_active = String.Format("Img_{0}Active", res_key_prefix)
        _res_name_hover = String.Format("Img_{0}Hover", res_key_prefix)
    End Sub

#End Region

#Region "Шаблоны изображения"

    Public ReadOnly Property ImgNoActive As System.Windows.Controls.ControlTemplate
        Get
            Return GetImg(Me._res_name_no_active, Me._imgNoActive)
        End Get
    End Property

    Public ReadOnly Property ImgActive As System.Windows.Controls.ControlTemplate
        Get
            Return GetImg(Me._res_name_active, Me._imgActive)
        End Get
    End Property

    Public ReadOnly Property ImgHover As System.Windows.Controls.ControlTemplate
        Get
            Return GetImg(Me._res_name_hover, Me._imgHover)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Получает шаблон изображения по имени ресурсов
    ''' </summary>
    ''' <param name="res_name">Имя ресурсов</param>
    Private Function GetImg(ByVal res_name As String, ByVal template As System.Windows.Controls.ControlTemplate) As System.Windows.Controls.ControlTemplate

        ' Loads only when no template was passed in and the key is not empty; an empty or Nothing
        ' key returns the passed template unchanged.
        If template Is Nothing AndAlso Not (String.IsNullOrEmpty(res_name)) Then

            ' LoadComponent reads the application's Images.xaml as a ResourceDictionary, and the
            ' entry under res_name must be a ControlTemplate or DirectCast throws.
            template = DirectCast(DirectCast(System.Windows.Application.LoadComponent(New System.Uri("/common/design-wpf/Images.xaml", System.UriKind.Relative)), System.Windows.ResourceDictionary)(res_name), System.Windows.Controls.ControlTemplate)

        End If

        Return template

    End Function
End Class

End Namespace
