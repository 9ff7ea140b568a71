' Shows a record's author on an "access" tab page and lets the author be changed. The page exists
' only in enterprise mode. The shared helpers build or refresh that page for a TabControl and load
' the author into it. For a new record the author is the current user; otherwise it is the given
' author id. DataLoad turns a Guid into a user row and shows the full name. The lookup button
' opens FormUserLookup and reloads with the chosen id. SetRowAuthor later copies the loaded row
' onto a data row through AccessInspector.
Imports System.ComponentModel
Imports System.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Public Class AuthorControl

#Region "Private fields"

  Private Const NotSpecIfied As String = "[не указан]"
  Private _AccessInspector As AccessInspector = AccessInspector.Instance
  Private _Author As UserDS.UserRow = Nothing

#End Region

#Region "Properties"

  Public ReadOnly Property Author As UserDS.UserRow
    Get
      Return _Author
    End Get
  End Property

  Public WriteOnly Property LocationXTextBox As Integer
    Set(value As Integer)
      Me.txtAuthor.Left = value
    End Set
  End Property

  Public WriteOnly Property WidthTextBox As Integer
    Set(value As Integer)
      Me.txtAuthor.Width = value
    End Set
  End Property

#End Region

#Region "Lifetime"

  Public Sub New()
    InitializeComponent()
  End Sub

  Public Sub New(isNew As Boolean, userCurrent As UserDS.UserRow)
    InitializeComponent()
    ' The lookup button works only in enterprise mode, only for an existing record, and only when
    ' the current user's accesslevel is 1. AndAlso skips reading userCurrent when isNew is true.
    bUsers.Enabled = (g_IsEnterprise AndAlso Not isNew AndAlso userCurrent.accesslevel = 1)
  End Sub

#End Region

#Region "PageMethods"

  ''' <summary>
  ''' Outside enterprise mode nothing is created and Nothing is returned, so callers must allow for
  ''' a Nothing control.
  ''' </summary>
  Public Shared Function AddAccessTabPage(tabControl As TabControl, isNew As Boolean, author As Guid, userCurrent As UserDS.UserRow) As AuthorControl
    If Not g_IsEnterprise Then
      Return Nothing
    End If

    Dim pageAccess As New TabPage
    Dim ctlAccess As New AuthorControl(isNew, userCurrent)

    ' Layout is suspended while the page is added and the control is docked and loaded. It resumes
    ' without forcing an immediate layout pass.
    pageAccess.SuspendLayout()
    tabControl.Controls.Add(pageAccess)
    pageAccess.Controls.Add(ctlAccess)

    pageAccess.Text = "Доступ"
    ctlAccess.Dock = DockStyle.Top
    ctlAccess.TabIndex = 0
    If isNew Then
      ctlAccess.DataLoad(userCurrent.user_id)
    Else
      ctlAccess.DataLoad(author)
    End If

    pageAccess.ResumeLayout(False)

    Return ctlAccess
  End Function

  ''' <summary>
  ''' ctlAuthor is ByRef. When it is not yet an AuthorControl, for example Nothing, the page is
  ''' created and the new control is handed back to the caller. The author is then loaded by the
  ''' branch below as well.
  ''' </summary>
  Public Shared Sub ReloadAccessTabPage(tabControl As TabControl, isNew As Boolean, author As Guid, ByRef ctlAuthor As AuthorControl, userCurrent As UserDS.UserRow)
    If Not g_IsEnterprise Then
      Return
    End If

    If Not TypeOf ctlAuthor Is AuthorControl Then
      ctlAuthor = AddAccessTabPage(tabControl, isNew, author, userCurrent)
    End If

    If isNew Then
      ctlAuthor.DataLoad(userCurrent.user_id)
    Else
      ctlAuthor.DataLoad(author)
    End If
  End Sub

#End Region

#Region "Data management"

  ''' <summary>
  ''' An empty id falls back to AccessInspector.AdminId. If that is empty too, the placeholder is
  ''' shown and _Author keeps whatever it held before.
  ''' </summary>
  Public Sub DataLoad(author As Guid)
    If author = Guid.Empty Then
      author = AccessInspector.AdminId
    End If

    If author = Guid.Empty Then
      txtAuthor.Text = NotSpecIfied
    Else
      Dim ds As UserDS = UserBO.GetById(author)
      ' Only the first returned row is used. With no rows, _Author becomes Nothing and the
      ' placeholder is shown, as it is for a null fullname.
      If ds.User.Count > 0 Then
        _Author = ds.User(0)
      Else
        _Author = Nothing
      End If
      If _Author IsNot Nothing AndAlso Not _Author.IsfullnameNull Then
        txtAuthor.Text = ds.User(0).fullname
      Else
        txtAuthor.Text = NotSpecIfied
      End If
    End If
  End Sub

  ''' <summary>
  ''' Does nothing outside enterprise mode. In enterprise mode ctlAuthor must not be Nothing, and
  ''' its Author may be Nothing if no user was found.
  ''' </summary>
  Public Shared Sub SetRowAuthor(row As DataRow, ctlAuthor As AuthorControl, isNew As Boolean, userCurrent As UserDS.UserRow)
    If Not g_IsEnterprise Then
      Return
    End If

    AccessInspector.SetRowAuthor(row, ctlAuthor.Author, isNew, userCurrent)
  End Sub

#End Region

#Region "Control events"

  Private Sub bUsers_Click(sender As System.Object, e As System.EventArgs) Handles bUsers.Click
    ' The text box is handed to the lookup form. Only an OK result reloads the author, using the
    ' UserId the form exposes.
    Dim formUserLookup As New FormUserLookup(txtAuthor)

    If formUserLookup.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      DataLoad(formUserLookup.UserId)
    End If
  End Sub

#End Region

End Class
