Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports

Namespace CreditorClaims
''' <summary>
''' Makes a template of the user's own: its name and file (the empty template or a Word file the
''' user loads, or a copy of the base template's file when cloning); or renames one (its properties).
''' On OK DocumentID is the template and IsOpenDocument whether to edit it now.
''' </summary>
Public Class TemplateDocumentForm
    Inherits Form

    Public Enum OpenMode
        NewTemplate
        CloneTemplate
        TemplateProperties
    End Enum

    ''' <summary>The template the new one goes beside (its group; Nothing: none), is cloned from or renamed; the mode and the name offered.</summary>
    Public Class Parameters
        Public ReadOnly BaseTemplate As DocumentGroupValuesDS.DocumentGroupValuesRow
        Public ReadOnly Mode As OpenMode
        Public ReadOnly Name As String

        Public Sub New(ByVal baseTemplate As DocumentGroupValuesDS.DocumentGroupValuesRow, ByVal mode As OpenMode, ByVal name As String)
            Me.BaseTemplate = baseTemplate
            Me.Mode = mode
            Me.Name = name
        End Sub
    End Class

    Private ReadOnly _parameters As Parameters
    Private ReadOnly _name As New TextBox() With {.Location = New Point(120, 12), .Width = 330}
    Private ReadOnly _fromFile As New CheckBox() With {.Text = "Загрузить шаблон из файла Word", .Location = New Point(120, 40), .AutoSize = True}
    Private ReadOnly _openDocument As New CheckBox() With {.Text = "Открыть шаблон для редактирования", .Checked = True, .Location = New Point(120, 64), .AutoSize = True}

    Public Property DocumentID As Guid

    Public ReadOnly Property IsOpenDocument As Boolean
        Get
            Return _openDocument.Checked
        End Get
    End Property

    Public Sub New(ByVal parameters As Parameters)
        _parameters = parameters
        _name.Text = parameters.Name
        Dim btnOk As New Button() With {.Text = "OK", .Location = New Point(294, 96)}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(375, 96)}
        AddHandler btnOk.Click, AddressOf OkClick
        Controls.AddRange(New Control() {New Label() With {.Text = "Название:", .Location = New Point(12, 15), .AutoSize = True}, _name, _fromFile, _openDocument, btnOk, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Новый шаблон документа"
        If parameters.Mode <> OpenMode.NewTemplate Then _fromFile.Visible = False
        If parameters.Mode = OpenMode.CloneTemplate Then Text = "Клонирование шаблона"
        If parameters.Mode = OpenMode.TemplateProperties Then
            Text = "Свойства шаблона"
            _openDocument.Checked = False
            _openDocument.Visible = False
        End If
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(464, 131)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub OkClick(sender As Object, e As EventArgs)
        Dim name As String = _name.Text.Trim()
        If name = String.Empty Then
            Alert.Warning(Me, "Укажите название шаблона.")
            Return
        End If
        Dim base = _parameters.BaseTemplate
        If _parameters.Mode = OpenMode.TemplateProperties Then
            Dim document = DocumentBO.GetById(base.document_id)
            document.Document(0).name = name
            DocumentBO.Update(document)
            DocumentID = base.document_id
            DialogResult = DialogResult.OK
            Return
        End If
        Dim template As String
        If _parameters.Mode = OpenMode.CloneTemplate Then
            template = TemplatesFM.CloneTemplate(name, base)
        Else
            template = If(_fromFile.Checked, TemplatesFM.LoadTemplate(name), TemplatesFM.CreateNewTemplateFile(name))
        End If
        If String.IsNullOrEmpty(template) Then Return
        DocumentID = DocumentBO.InsertCustom(name, template)
        ' The template lists read templates by their group rows: one without a base goes into no category (Guid.Empty).
        DocumentGroupValuesBO.Insert(DocumentID, If(base IsNot Nothing AndAlso Not base.Isdocumentgroup_idNull, base.documentgroup_id, Guid.Empty))
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
