' Handles the commands of the mail section. EnabledCommand gates each command id on whether a
' procedure is selected and on the grid's selection state. CheckedCommand marks the active section
' button by comparing its id with GARTAROState.CurrentSection. DoCommand sends enabled commands to
' the create, open or delete handlers, which route through the Overridable DoMailProps and
' DoDeleteMail; both have empty bodies in this class. One shared instance is kept in
' currentInstance, and the nested MailActions class holds the shared Action objects that the
' toolbar, popup and section lists reuse.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.UI.Controls
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase.UIFilters

Namespace CreditorClaims
Public Class MailController
    Inherits SectionController

    ''' <summary>
    ''' Holds the most recently constructed controller, because every constructor call overwrites
    ''' it, so MailControllerInstance reaches only that last one.
    ''' </summary>
    Private Shared currentInstance As MailController = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Registering here makes even instances created outside CreateInstance the current one.
        currentInstance = Me
    End Sub

    ''' <summary>
    ''' Each read builds a new ActionToolbar; ToolbarActions places it first, and its "NewMail" id
    ''' is the one EnabledCommand and DoCommand test.
    ''' </summary>
    Protected Overridable ReadOnly Property FirstAction As Action
        Get
            Return New ActionToolbar("NewMail", "Создать запись реестра", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        End Get
    End Property

    Public Shared Property MailControllerInstance As MailController
        Get
            Return currentInstance
        End Get
        Set(ByVal value As MailController)
            currentInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Equivalent to calling the constructor, which already stores Me in currentInstance; this
    ''' assignment stores the same object again.
    ''' </summary>
    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        currentInstance = New MailController(view)
    End Sub

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        ' Every listed command below requires a selected procedure; only Case Else leaves the
        ' decision to the base class.
        Dim procedureSelected = MyBase.GARTAROState.IsProcedureSelected
        Select Case command
            Case "NewMail"
                ' Creation is refused inside the registry section. For example, with a procedure
                ' selected, "MailInSection" gives True and "MailRegistrySection" gives False.
                Return procedureSelected AndAlso MyBase.GARTAROState.CurrentSection <> "MailRegistrySection"
            Case "ShowMailProps"
                ' Properties open only when IsSingle holds, while delete and print accept any
                ' non-empty selection.
                Return procedureSelected AndAlso MyBase.GARTAROState.IsSingle
            Case "DeleteMail"
                Return procedureSelected AndAlso MyBase.GARTAROState.IsHasSelection
            Case "Print"
                Return procedureSelected AndAlso MyBase.GARTAROState.IsHasSelection
            Case "FilterMail", "GridSettingsMenu", "Filters"
                Return procedureSelected
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        ' Returns True only for the button whose id equals the current section string, so at most
        ' one of these six section buttons is checked.
        Select Case command
            Case "MailInSection"
                Return MyBase.GARTAROState.CurrentSection = "MailInSection"
            Case "MailOutSection"
                Return MyBase.GARTAROState.CurrentSection = "MailOutSection"
            Case "MailRegistrySection"
                Return MyBase.GARTAROState.CurrentSection = "MailRegistrySection"
            Case "MailAgreementSection"
                Return MyBase.GARTAROState.CurrentSection = "MailAgreementSection"
            Case "MailOrderSection"
                Return MyBase.GARTAROState.CurrentSection = "MailOrderSection"
            Case "MailOtherSection"
                Return MyBase.GARTAROState.CurrentSection = "MailOtherSection"
            Case Else
                Return MyBase.CheckedCommand(command)
        End Select
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        ' The aliases "BInsert", "DClick", "BEnter" and "BDelete" are not cased in EnabledCommand,
        ' so their enablement comes from MyBase.EnabledCommand rather than from the rules above.
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case "NewMail", "BInsert"
                        CreateMail()

                    Case "ShowMailProps", "DClick", "BEnter"
                        OpenMailProps()

                    Case "DeleteMail", "BDelete"
                        DoDeleteMail()

                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                ' Restoring the cursor in Finally keeps the wait cursor from sticking after a
                ' failed handler.
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Shared ReadOnly Property PanelActions As MenuEntry()
        Get
            ' Returns a new empty array on each read, so the panel gets no entries.
            Return New MenuEntry() {}
        End Get
    End Property

    Public Overrides ReadOnly Property ToolbarActions As Action()
        Get
            Return New Action() {FirstAction, MailActions.DeleteAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions As Action()
        Get
            Return New Action() {MailActions.ShowProps, MailActions.DeleteAction}
        End Get
    End Property

    ''' <summary>"Печать": the journal of the selected records (EnabledCommand enables it for a selection).</summary>
    Public Overrides ReadOnly Property PrintActions As Action()
        Get
            ' PrintActions always contains exactly this single Print action.
            Return New Action() {SectionController.PrintActionSet.Print}
        End Get
    End Property

    ''' <summary>
    ''' isNew is True when called from CreateMail and False when called from OpenMailProps.
    ''' </summary>
    Protected Overridable Sub DoMailProps(ByVal isNew As Boolean)
    End Sub

    Private Sub CreateMail()
        Me.DoMailProps(True)
        ' In the PersonalItemList section, the grid selection step below is skipped.
        If MyBase.GARTAROState.CurrentSection = "PersonalItemList" Then
            Return
        End If
        ' Makes the last data row the current row and the only selected row, then scrolls to it.
        ' For example, with 5 rows, index 4 is used.
        Dim grid = MyBase.GARTAROState.GridContentView.ContentViewGrid.Grid
        Dim rowCount As Integer = grid.DataRows.Count
        ' An empty grid or a hidden last row leaves the selection unchanged.
        If rowCount > 0 Then
            Dim lastRow = grid.DataRows(rowCount - 1)
            If lastRow.Visible Then
                grid.CurrentRow = lastRow
                grid.SelectedRows.Clear()
                grid.SelectedRows.Add(grid.CurrentRow)
                grid.CurrentRow.BringIntoView()
            End If
        End If
    End Sub

    Private Sub OpenMailProps()
        Me.DoMailProps(False)
    End Sub

    ''' <summary>
    ''' Reached from DoCommand for "DeleteMail" and "BDelete"; its body is empty in this class.
    ''' </summary>
    Protected Overridable Sub DoDeleteMail()
    End Sub

    Public Class MailActions
        ''' <summary>
        ''' Shared fields are initialised once for the type. Each first constructor argument is the
        ''' command id that EnabledCommand, CheckedCommand or DoCommand match on.
        ''' </summary>
        Public Shared ShowProps As Action = New Action("ShowMailProps", "Свойства", "TOpenInfo.png")

        Public Shared DeleteAction As Action = New ActionToolbar("DeleteMail", "Удалить", "TDelete.png") With {
            .IsVisibleText = True
        }

        Public Shared CopyAction As Action = New ActionToolbar("CopyMail", "Клонировать", "TCopy.png") With {
            .IsVisibleText = True
        }

        Public Shared MailRegistryAction As Action = New ActionToolbar("CreateMailRegistry", "Реестр писем", "TMailRegistryIcon.png") With {
            .IsVisibleText = True
        }

        ''' <summary>
        ''' Passing String.Empty as the third argument gives this entry no image, as with the other
        ''' String.Empty entries below.
        ''' </summary>
        Public Shared ReturnAction As Action = New Action("IsReturn", "Пометить как возврат", String.Empty)

        Public Shared PrintInventoryAction As Action = New Action("PrintInventory", "Печать описи вложений ф.107", String.Empty)

        Public Shared ResponseAction As Action = New ActionToolbar("ResponseToMailOut", "Зарегистрировать ответ", String.Empty) With {
            .IsVisibleText = True
        }

        Public Shared GenerateFileAction As Action = New ActionToolbar("GenereateFile", "Сгенерировать пакет писем", "TMailRegistryIcon.png") With {
            .IsVisibleText = True
        }

        Public Shared ExportExcelAction As Action = New ActionToolbar("ExportExcel", "Экспорт в MS Excel", String.Empty) With {
            .IsVisibleText = True
        }

        ''' <summary>
        ''' The ActionTypes.Section ids below are the values CheckedCommand compares with
        ''' GARTAROState.CurrentSection.
        ''' </summary>
        Public Shared MailInSectionAction As Action = New Action("MailInSection", "Входящие", "income.gif", ActionTypes.Section)

        Public Shared MailOutSectionAction As Action = New Action("MailOutSection", "Исходящие", "outcome.gif", ActionTypes.Section)

        Public Shared MailRegistrySectionAction As Action = New Action("MailRegistrySection", "Почтовые реестры", "outcome+.gif", ActionTypes.Section)

        Public Shared AgreementSectionAction As Action = New Action("MailAgreementSection", "Договоры", "docs.gif", ActionTypes.Section)

        Public Shared OrderSectionAction As Action = New Action("MailOrderSection", "Приказы", "order.gif", ActionTypes.Section)

        Public Shared OtherSectionAction As Action = New Action("MailOtherSection", "Прочие", "other.gif", ActionTypes.Section)
    End Class
End Class
End Namespace
