' Edits one measure taken in the procedure: its kind, text, optional date and result. The
' procedure type decides which list of kinds is offered, but any text may be typed instead. Fields
' are filled from EditedMeasure in the constructor and copied back to the same object only when
' the form closes with OK. In view mode the fields and the OK button are disabled.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model.Procedures

Namespace CreditorClaims
''' <summary>
''' A measure the manager took in the procedure (MeasureInfo): its kind (those of the procedure's
''' type are offered, any text may be typed), the measure, its date and result. A new measure is
''' created, an existing one is changed in place; EditedMeasure holds it on OK. In view mode nothing changes.
''' </summary>
Public Class MeasureDialog
    Inherits Form

    ''' <summary>
    ''' Both lists end with "Иные меры", which is also the kind given to a new measure.
    ''' </summary>
    Private Shared ReadOnly CitizenKinds As String() = {"Совершение должником сделок с имуществом с письменного согласия ФУ или по решению АС",
        "Заявления о признании недействительными сделок", "Заявления об истребовании имущества должника из чужого незаконного владения",
        "Ведение в судах дел по имуществу гражданина", "Иные меры"}
    Private Shared ReadOnly CompanyKinds As String() = {"Совершение должником сделок с имуществом с письменного согласия ВУ",
        "Требования, предъявляемые в АС, о признании недействительности сделок", "Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества",
        "Ходатайства в АС об отстранении руководителя должника от должности", "Иные меры"}

    Public EditedMeasure As MeasureInfo
    ''' <summary>
    ''' DropDown style lets the user type a kind that is not in the list.
    ''' </summary>
    Private ReadOnly _kind As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDown, .Width = 400}
    Private ReadOnly _measure As New TextBox() With {.Width = 400, .Multiline = True, .Height = 60}
    ''' <summary>
    ''' An unchecked box means the measure has no date.
    ''' </summary>
    Private ReadOnly _date As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
    Private ReadOnly _result As New TextBox() With {.Width = 400, .Multiline = True, .Height = 60}

    Public Sub New(procedureId As Guid, isViewMode As Boolean, measure As MeasureInfo)
        ' A given measure is edited in place, so the caller's object changes on OK. Without one, a
        ' new measure is created.
        EditedMeasure = If(measure, New MeasureInfo() With {.ВидМеры = "Иные меры"})
        ' Only these two procedure types get the citizen list. Every other type gets the company
        ' list.
        Dim isCitizen = procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеализацияИмущества) OrElse
                        procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.РеструктуризацияДолгов)
        _kind.Items.AddRange(If(isCitizen, CitizenKinds, CompanyKinds))
        _kind.Text = EditedMeasure.ВидМеры
        _measure.Text = EditedMeasure.ПринятаяМера
        _date.Checked = EditedMeasure.ДатаПринятойМеры.HasValue
        ' Without a stored date the picker keeps its own default value but stays unchecked.
        If EditedMeasure.ДатаПринятойМеры.HasValue Then _date.Value = EditedMeasure.ДатаПринятойМеры.Value
        _result.Text = EditedMeasure.Результат
        Dim layout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8), .Enabled = Not isViewMode}
        For Each pair In {New KeyValuePair(Of String, Control)("Вид меры:", _kind), New KeyValuePair(Of String, Control)("Принятая мера:", _measure),
                          New KeyValuePair(Of String, Control)("Дата:", _date), New KeyValuePair(Of String, Control)("Результат:", _result)}
            layout.Controls.Add(New Label() With {.Text = pair.Key, .AutoSize = True, .Anchor = AnchorStyles.Left})
            layout.Controls.Add(pair.Value)
        Next
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Enabled = Not isViewMode}
        DialogLayout.AddButtons(Me, btnOk, layout)
        Text = "Принятая мера"
        ClientSize = New Size(540, 260)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Values are copied back only on OK. Closing any other way leaves EditedMeasure as it was.
        If DialogResult = DialogResult.OK Then
            EditedMeasure.ВидМеры = _kind.Text
            EditedMeasure.ПринятаяМера = _measure.Text
            ' The time part is dropped, and an unchecked picker stores Nothing.
            EditedMeasure.ДатаПринятойМеры = If(_date.Checked, _date.Value.Date, CType(Nothing, Date?))
            EditedMeasure.Результат = _result.Text
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
