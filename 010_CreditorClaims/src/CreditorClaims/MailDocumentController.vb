Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports.BO
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS.AppCommands

Namespace CreditorClaims
''' <summary>
''' A mail section whose records open one by one in a properties dialog and are deleted one by one by id.
''' By default the records are the MailOther documents of one document_type (MailOtherDialog, MailOtherBO.Delete);
''' the agreements, orders and other documents sections name their type, the outgoing and incoming mail override both.
''' "Печать" prints the journal of the selected records.
''' </summary>
Public Class MailDocumentController
    Inherits MailController

    Private Shared ReadOnly LOG As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailDocumentController))

    Private ReadOnly m_documentType As MailOtherDS.document_enum

    Protected Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Protected Sub New(ByVal view As IView, ByVal documentType As MailOtherDS.document_enum)
        Me.New(view)
        m_documentType = documentType
    End Sub

    ''' <summary>The properties dialog of the record mailId, Guid.Empty for a new one.</summary>
    Protected Overridable Function CreatePropsDialog(ByVal mailId As Guid) As Form
        Return New MailIn.MailOtherDialog(GARTAROState.ManProcId, mailId, m_documentType, Global.CreditorClaims.GartaroState.CurrentUser.Id, False)
    End Function

    Protected Overridable Sub DeleteRecord(ByVal mailId As Guid)
        MailOtherBO.Delete(mailId)
    End Sub

    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim mailId As Guid = Guid.Empty
        If Not isNew Then mailId = CType(GARTAROState.CurrentRow("mail_id"), Guid)
        Using form As Form = CreatePropsDialog(mailId)
            form.ShowDialog(GARTAROState.MainForm)
        End Using
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        If Not MayDelete() Then Return
        If Not Alert.YesNo(GARTAROState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then Return
        Dim rows = GARTAROState.SelectedRows.Cast(Of DataRow)().ToList()
        If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then LogDeleted(GARTAROState.ManProcId, rows)
        For Each row As DataRow In rows
            DeleteRecord(CType(row("mail_id"), Guid))
        Next
        DoCommand("Refresh")
    End Sub

    ''' <summary>In the enterprise edition a deletion needs the Delete right on the procedure's project group.</summary>
    Protected Function MayDelete() As Boolean
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Delete) Then
                Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return False
            End If
        Catch ex As Exception
            LOG.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The "Удалена запись" entry of the change log for each record about to be deleted (its number, name and date),
    ''' as the postal registry's deletion writes it.
    ''' </summary>
    Public Shared Sub LogDeleted(ByVal manProcId As Guid, ByVal rows As IEnumerable(Of DataRow))
        Dim logs As New LogsController()
        For Each row In rows
            Dim text = "№ " & row("mail_number").ToString()
            If Not IsDBNull(row("document_name")) Then text &= " " & row("document_name").ToString()
            If Not IsDBNull(row("send_date")) Then text &= ", дата: " & CDate(row("send_date")).ToShortDateString()
            logs.AddLogsToRow(row, "Удалена запись ", text, GartaroState.CurrentUser.Id, manProcId)
        Next
        logs.SaveLogsToDB(Nothing)
    End Sub

    Protected Overrides Sub DoPrint()
        Dim rows = GARTAROState.SelectedRows
        Select Case m_documentType
            Case MailOtherDS.document_enum.agreement
                Dim debtor = DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
                ReportBO.PrintMailAgreementList(rows, If(debtor.IsnameNull(), String.Empty, debtor.name))
            Case MailOtherDS.document_enum.order
                ReportBO.PrintMailOrderList(rows.Cast(Of DataRow)().Select(Function(row) MailOrderBO.GetById(CType(row("mail_id"), Guid)).MailOrder(0)).ToList())
            Case Else
                ReportBO.PrintMailOtherList(rows)
        End Select
    End Sub
End Class
End Namespace
