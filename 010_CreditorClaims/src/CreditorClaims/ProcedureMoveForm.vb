' Dialog for choosing the procedure that a manager's procedure record is moved to. The
' four-argument constructor stores the debtor, procedure and manager ids. The Load handler uses
' them to confirm the source record exists and to fill the combo box with candidate procedures.
' The caller reads the choice back through ProcedureIdToMove.
Imports System.ComponentModel

Namespace CreditorClaims
Public Class ProcedureMoveForm

    Public ReadOnly Property ProcedureIdToMove() As Guid
        Get
            Dim selectedValue = cmbProcList.SelectedValue()
            ' With no selection, the Nothing return converts to the Guid default value instead of
            ' failing on the cast.
            If selectedValue Is Nothing Then Return Nothing
            Return DirectCast(selectedValue, Guid)
        End Get
    End Property


    Private m_debtorId As Guid
    Private m_procedureId As Guid
    Private m_oldManagerId As Guid
    Private m_managerId As Guid

    Public Sub New()
        InitializeComponent()
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Sub New(id1 As Guid, id2 As Guid, id3 As Guid, id4 As Guid)
        Me.New()
        m_debtorId = id1
        m_procedureId = id2
        m_oldManagerId = id3
        m_managerId = id4
    End Sub

    Private Sub ProcedureMoveForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' If no record matches the old manager, procedure and debtor, the handler stops after the
        ' message, and the combo is neither filled nor enabled here.
        Dim mpAssignPO As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureDataTable = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetById(m_oldManagerId, m_procedureId, m_debtorId).ManagerProcedure
        If mpAssignPO.Count = 0 Then
            lblText.Text = "Не найдена процедура для перевода. Перевод невозможен."
            Return
        End If
       
        ' 2) Процедура найдена
        lblText.Text = "В списке показаны только процедуры, в которые возможен перевод."
        lblCombo.Enabled = True
        cmbProcList.Enabled = True

        Dim listProcForMoveFiltered As List(Of GALRIRIX.GARTARO.Data.ItemList) = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetProceduresForMove(m_oldManagerId, m_debtorId, m_procedureId)
        ' Получено 1 или более процедур
        If listProcForMoveFiltered.Count > 0 Then
            ' Binding a non-empty list selects its first item and raises SelectedIndexChanged,
            ' which enables btnMove. An empty list is not bound, so btnMove is not enabled here.
            cmbProcList.DataSource = listProcForMoveFiltered
            cmbProcList.ValueMember = "Value"
            cmbProcList.DisplayMember = "Description"
        End If

    End Sub

    Private Sub cmbProcList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbProcList.SelectedIndexChanged
        ' Активация кнопки "ОК" в зависимости от выбранной процедуры (не доступна при выборе пустой строки)
        btnMove.Enabled = cmbProcList.SelectedIndex > -1
    End Sub

End Class
End Namespace
