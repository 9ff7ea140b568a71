' Declares the designer-generated side of a Windows Form that implements
' IManagerProcedurePropsExternal and IManagerProcedureForm. It holds the form's child controls,
' the component container that owns its non-visual components, and the form-level state. Dispose
' releases that container before handing off to the base Form. Controls declared WithEvents can
' bind handlers through Handles clauses, while MeasureList and SubsidiaryTab are plain fields. The
' remaining fields form the shared state that the other members of the class work on: a log4net
' logger, two string constants, identifiers, the ManagerProcedureDS dataset and its current row,
' the DeptorDS row, and a BackgroundWorker.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GARTARO.Domain

Namespace CreditorClaims
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on the Dispose(True) path. When disposing is
            ' False, as on the finalizer path, the container is left alone because the objects it
            ' references may already have been finalized.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base Form still releases its window handle and child
            ' controls even if disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in this class attach to these controls' events with Handles clauses.
    ''' Assigning a new instance to such a field moves those handlers to the new object
    ''' automatically.
    ''' </summary>
    Friend WithEvents _listRepresentation As ListRepresentation
    Friend WithEvents _mainPanel As System.Windows.Forms.Panel
    Friend WithEvents _cancelButton As FormButton
    Friend WithEvents _okButton As FormButton
    Friend WithEvents _validationToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _sortContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _sortSubsidiaryContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents _moveButton As FormButton
    Friend WithEvents _closeButton As FormButton
    Friend WithEvents _commandImageList As System.Windows.Forms.ImageList
    Friend WithEvents _otherTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _propsRepTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _memoTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _teamTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _descriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _noteTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _teamGrid As ClickEditDataGrid
    Friend WithEvents _toolBar As System.Windows.Forms.ToolBar
    Friend WithEvents _addSpecialistButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _editSpecialistButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _deleteSpecialistButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _extraToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _refreshButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _sortButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _projectGroupTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _propsTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _abuseTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _appealsListBox As System.Windows.Forms.ListBox
    Friend WithEvents _appealsToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents _addAppealButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _editAppealButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _deleteAppealButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _packageRequestsButton As RedFormButton
    Friend WithEvents _measureTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _measureListHost As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' Declared without WithEvents, so any event subscription on this control has to be made with
    ''' AddHandler rather than a Handles clause; the same holds for SubsidiaryTab.
    ''' </summary>
    Friend MeasureList As GALRIRIX.GARTARO.UIBase.UCMeasureList
    Friend WithEvents _otherInfoLabel As System.Windows.Forms.Label
    Friend WithEvents _noteInfoLabel As System.Windows.Forms.Label
    Friend WithEvents _subsidiaryTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _subsidiaryHost As System.Windows.Forms.Integration.ElementHost
    Friend SubsidiaryTab As GARTARO.Data.CS.Subsidiary.UCSubsidiaryTabPage
    Friend WithEvents _appealsListPanel As System.Windows.Forms.Panel
    Friend WithEvents _appealsToolbarPanel As System.Windows.Forms.Panel
    Friend WithEvents _projectGroupTitleLabel As System.Windows.Forms.Label
    Friend WithEvents _changeProjectGroupButton As System.Windows.Forms.Button
    Friend WithEvents _projectGroupTitleCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents _publishInfoTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _additionalInfoBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents _generalTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _publishInfoBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents _mainInfoBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents _manProcTeamBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents _advert1Label As System.Windows.Forms.Label
    Friend WithEvents _sendEmailLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _advert3Label As System.Windows.Forms.Label
    Friend WithEvents _aboutEnterpriseLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _advert2Label As System.Windows.Forms.Label
    Friend WithEvents _noteTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _attachedFilesTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _attachedFilesBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents _previewHost As GALRIRIX.GARTARO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents _photoPreviewBox As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Shared, so every instance of the form writes through one logger named after the
    ''' ManagerProcedureForm type.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerProcedureForm))

#Region "Constants and class members"

    ''' <summary>
    ''' Composite format string with a single {0} placeholder. String.Format needs at least one
    ''' argument for it, and any extra arguments are ignored.
    ''' </summary>
    Private Const NewProcedureTitleFormat As String = "Новая процедура по {0}"

    Private _lookupFilter As LookupFilter

    ''' <summary>
    ''' Guid fields start as Guid.Empty until something assigns them.
    ''' </summary>
    Private _managerProcedureId As Guid
    Private _projectGroupId As Guid

    Private _deptorId As Guid

    Private _formMode As Integer

    Private _managerProcedureData As ManagerProcedureDS

    Private _currentProcedureRow As ManagerProcedureDS.ManagerProcedureRow 'берём текущую строку процедуры
    Private _deptorRow As DeptorDS.DeptorRow 'берём текущую запись DeptorDS.Deptor


    Private _extensionDate As DateTime
    Private _auxiliaryId As Guid



    ''' <summary>
    ''' ReadOnly means it can be assigned only here or in a constructor, so the referenced object
    ''' cannot be replaced afterwards, although its members may still change. _projectGroupId is a
    ''' separate field and can change independently of it.
    ''' </summary>
    Private ReadOnly _projectGroup As ProjectGroup


    ''' <summary>
    ''' Comma-separated with no spaces, so splitting on "," yields exactly the two names ViewRefresh
    ''' and ViewSort. A space after the comma would become part of the second name.
    ''' </summary>
    Private Const ToolbarCommandNames As String = "ViewRefresh,ViewSort"
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a thread-pool thread. When started from the UI thread, it
    ''' raises ProgressChanged and RunWorkerCompleted back on that thread, which is where control
    ''' updates must happen.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker

#End Region


End Class
End Namespace
