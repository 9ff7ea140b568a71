' Lists the specialists engaged in the current procedure on a hosted page and handles the page's
' add, edit, clone and delete calls. GetContentForTab builds the full list, and the other calls
' return only the single affected item as JSON, or an empty string or False when nothing changed.
' Add and edit run the modal ManagerProcedureTeamEdit dialog. Clone copies an existing row into a
' new dataset and saves it, and delete blocks removal while current claims exist. Every path
' converts rows through ToTeamItem, so full loads and single-item updates are formatted the same
' way.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Filters
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Model
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports log4net

Namespace CreditorClaims


<System.Runtime.InteropServices.ComVisible(True)>
Public Class TeamTab
    Inherits ProcedureTabBase
    Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab)
    ''' <summary>
    ''' The shared logger is used only by the error path in DeleteManProcTeam.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(TeamTab))

    Public Sub New(ByVal ownerForm As Form, ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal debtorRow As DeptorDS.DeptorRow, ByVal managerRow As ManagerDS.ManagerRow)
        MyBase.New(DirectCast(ownerForm, IManagerProcedureForm), procedureRow, debtorRow, managerRow)
    End Sub

    Public Function GetTabName() As String Implements IManagerProcedureExternalTab.GetTabName
        Return "manProcTeam"
    End Function

    Public Function GetContentForTab() As String Implements IManagerProcedureExternalTab.GetContentForTab
        Dim result As ManProcTeamTab = New ManProcTeamTab() With
                {
                    .IsEnterprise = CBool(IsEnterprise.ToString()),
                    .Team = LoadTeamItems()
                }
        ' The procedure's readable and short names are copied from ManProc onto the nested
        ' ProcedureType object.
        result.ProcedureType.Title = ManProc.p_readablename
        result.ProcedureType.ShortTitle = ManProc.p_shortname
        Return JsonConvert.SerializeObject(result)
    End Function

    Public Sub TabReady() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).TabReady
        Parent.SetTabReady("manProcTeam")
    End Sub

    Public Function AddNewManProcTeam() As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).AddNewManProcTeam
        ' Passing Guid.Empty instead of an existing team id opens the dialog for a new record.
        Using form As New ManagerProcedureTeamEdit(ManProc.manproc_id, Guid.Empty)
            Const EVENT_TITLE As String = "Свойства привлеченного специалиста — Новый"
            GoogleAnalytics.Instance().SendScreen(EVENT_TITLE)
            Dim source As New ManProcTeamItem()
            form.ShowDialog()
            ' On OK, only the first row of the dialog's result is converted. An empty string on
            ' cancel tells the page there is nothing to add.
            If form.DialogResult = DialogResult.OK Then
                Dim row = form.Result.ManagerProcedureTeam(0)
                Return JsonConvert.SerializeObject(ToTeamItem(row))
            Else
                Return ""
            End If
        End Using
    End Function

    Public Function EditManProcTeam(id As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).EditManProcTeam
        ' New Guid(id) throws FormatException when id is not a valid GUID string, and that
        ' exception is not caught here.
        Using form As New ManagerProcedureTeamEdit(ManProc.manproc_id, New Guid(id))
            Dim source As New ManProcTeamItem()
            form.ShowDialog()
            If form.DialogResult = DialogResult.OK Then
                Dim row = form.Result.ManagerProcedureTeam(0)
                Return JsonConvert.SerializeObject(ToTeamItem(row))
            Else
                Return ""
            End If
        End Using
    End Function

    Public Function DeleteManProcTeam(id As String) As Boolean Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).DeleteManProcTeam
        Try
            ' A missing record returns False without any message.
            Dim row = BO.ManagerProcedureTeamBO.GetById(New Guid(id)).ManagerProcedureTeam.FirstOrDefault()
            If row Is Nothing Then
                Return False
            End If

            ' Records flagged is_create_cur_claim cannot be deleted here, and the user is told to
            ' remove the current claims first.
            If (row.is_create_cur_claim) Then
                Alert.Info(Nothing, "Для данного привлеченного специалиста созданы текущие требования. Перед удалением записи необходимо удалить текущие требования")
                Return False
            End If

            Dim stDs = BO.CreditorClaimBO.GetByManProcTeamId(New Guid(id))

            ' Rows with the flag have already returned, so this reduces to the claim count.
            ' Confirmation is asked only when no claims are linked, and with linked claims the
            ' delete proceeds without asking.
            If Not row.is_create_cur_claim AndAlso stDs.CreditorClaim.Count <= 0 Then
                If Not Alert.YesNo(Nothing, "Вы уверены, что хотите удалить специалиста(ов) из списка?") Then
                    Return False
                End If
            End If

            Return BO.ManagerProcedureTeamBO.Delete(row)
        Catch ex As Exception
            Alert.Error("Произошла ошибка при удалении записи о привлеченном специалисте", ex)
            _log.ErrorFormat("Произошла ошибка при удалении записи о привлеченном специалисте: {0}", ex)
            Return False
        End Try
    End Function

    Public Function CloneManProcTeam(id As String) As String Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).CloneManProcTeam
        ' The source record is loaded by id and fails with FormatException if id is not a GUID,
        ' since this method has no Try block.
        Dim MntProcTeamDs = ManagerProcedureTeamBO.GetById(New Guid(id))

        Dim manProcDS = New ManagerProcedureTeamDS

        ' The new row is created in its own dataset before the source check, so it is simply
        ' discarded when the source is missing.
        Dim mngrPrcTeamNewRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow = BO.ManagerProcedureTeamBO.NewManagerProcedureTeamRow(manProcDS)

        Dim fRow = MntProcTeamDs.ManagerProcedureTeam.FirstOrDefault()

        If fRow Is Nothing Then

            Alert.Warning(Nothing, "Ошибка при получении записи привлеченного специалиста")

            Return String.Empty
        Else
            ' CloneManProcTeam fills the new row from fRow. The row is then added to manProcDS and
            ' saved with Create, and the JSON comes from that new row.
            mngrPrcTeamNewRow = ManagerProcedureTeamBO.CloneManProcTeam(fRow, mngrPrcTeamNewRow)

            manProcDS.ManagerProcedureTeam.AddManagerProcedureTeamRow(mngrPrcTeamNewRow)

            ManagerProcedureTeamBO.Create(manProcDS)

            Return JsonConvert.SerializeObject(ToTeamItem(mngrPrcTeamNewRow))
        End If
    End Function

    Public Sub OpenInstructions() Implements IManagerProcedureTeamTabExternal(Of ManProcTeamTab).OpenInstructions
        Process.Start("https://help.example/gartaro.php?id=28")
    End Sub

    Public Function LoadTeamItems() As List(Of ManProcTeamItem)
        Dim ds As ManagerProcedureTeamDS = ManagerProcedureTeamBO.GetAll(ManProc.manproc_id)
        Dim result As New List(Of ManProcTeamItem)()
        ' Produces one item per team row, in the order GetAll returns them.
        For Each row As ManagerProcedureTeamDS.ManagerProcedureTeamRow In ds.ManagerProcedureTeam
            Dim item As New ManProcTeamItem()
            item = ToTeamItem(row)
            result.Add(item)
        Next
        Return result
    End Function

    Public Function ToTeamItem(row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As ManProcTeamItem
        Dim result As New ManProcTeamItem()
        result.Id = row.team_id
        result.ContactName = row.fullname
        ' ToShortDateString follows the current culture, so date text varies by machine settings.
        If (Not row.Isstarting_dateNull()) Then result.DateOfConclusionOfTheContract = row.starting_date.ToShortDateString()
        Dim amountFormat As String = "#,0.00"

        ' payment_type 0 gives the plain amount, 1 adds an hourly suffix, and 2 and 3 give fixed
        ' texts without the amount. Any other value leaves Payment empty, and a null type falls
        ' back to the plain amount. For example, amount 1500.5 with type 1 formats to 1,500.50
        ' руб./час, with separators taken from the current culture.
        If (Not row.Ispayment_typeNull()) Then
            Select Case row.payment_type
                Case 0
                    If Not row.IsamountNull() Then result.Payment = Format(Convert.ToDouble(row.amount), amountFormat)
                Case 1
                    If Not row.IsamountNull() Then result.Payment = Format(Convert.ToDouble(row.amount), amountFormat) & " руб./час"
                Case 2
                    result.Payment = "В зависимости от выполненных работ, согласно актам"
                Case 3
                    result.Payment = "В зависимости от оказанных услуг, согласно актам"
            End Select
        Else
            If Not row.IsamountNull() Then result.Payment = Format(Convert.ToDouble(row.amount), amountFormat)
        End If

        ' A concrete expiration date takes precedence over the free-text description. If both are
        ' null, EndOfTheContract stays unset.
        If (Not row.Isexpiration_dateNull()) Then
            result.EndOfTheContract = row.expiration_date.ToShortDateString()
        ElseIf (Not row.Isexpiration_descNull()) Then
            result.EndOfTheContract = row.expiration_desc
        End If

        ' The contract counts as extended only when additional_contract is both non-null and
        ' non-empty.
        If (Not row.Isadditional_contractNull() AndAlso Not String.IsNullOrEmpty(row.additional_contract)) Then
            result.ContractExtended = True
        Else
            result.ContractExtended = False
        End If

        Return result
    End Function


End Class

End Namespace
