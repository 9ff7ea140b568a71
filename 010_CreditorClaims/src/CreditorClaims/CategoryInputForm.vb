' A dialog for entering an expense category that accepts only non-empty text. The text box stays
' in the validation colour while empty and is rechecked on every edit. OK closes the dialog only
' when the check passes. Enter follows the same path as OK, and Escape cancels.
Imports GALRIRIX.Common

Namespace CreditorClaims

    ''' <summary>
    ''' Форма ввода вида расходов
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CategoryInputForm

        ''' <summary>
        ''' normalBackColor is captured after InitializeComponent, so the designer's colour is what
        ''' gets restored once the text becomes valid.
        ''' </summary>
        Private ReadOnly badValueColor As Color
        Private ReadOnly normalBackColor As Color

        ''' <summary>
        ''' Конструктор
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            InitializeComponent()

            badValueColor = ValidationContext.GetBadValueColor()
            normalBackColor = txtBoxCategory.BackColor

            ' The initial check marks an empty box immediately, before the user types anything.
            CheckData()
        End Sub

        ''' <summary>
        ''' Введенный вид расходов
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Category() As String
            Get
                Return txtBoxCategory.Text
            End Get
            Set(ByVal value As String)
                ' Setting the text raises TextChanged, so assigning Category also revalidates and
                ' recolours the box.
                txtBoxCategory.Text = value
            End Set
        End Property

        Private Sub FormKeyDown( _
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles Me.KeyDown

            Select Case e.KeyCode
                Case Keys.Enter
                    ' Enter goes through btnOk_Click, so it cannot close the dialog with an empty
                    ' category.
                    btnOk_Click(Me, EventArgs.Empty)
                Case Keys.Escape
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End Select
        End Sub


        ''' <summary>
        ''' Подтверждение ввода
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
            ' When the check fails DialogResult is left unset, and the dialog stays open with the
            ' box highlighted.
            If CheckData() Then
                Me.DialogResult = DialogResult.OK
            End If
        End Sub

        ''' <summary>
        ''' Проверка значения вида расхода
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CheckData() As Boolean
            ' Only null or empty text is rejected, so whitespace-only input passes.
            If String.IsNullOrEmpty(Category) Then
                txtBoxCategory.BackColor = badValueColor
                Return False
            Else
                txtBoxCategory.BackColor = normalBackColor
                Return True
            End If
        End Function

        Private Sub txtBoxCategory_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBoxCategory.TextChanged
            CheckData()
        End Sub

    End Class
End Namespace
