Imports System.ComponentModel
Imports log4net

Namespace CreditorClaims
Partial Public Class ManagerEditForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This stays Guid.Empty until a caller assigns a manager.
    ''' </summary>
    Public ManagerGuid As Guid = Guid.Empty
    ''' <summary>
    ''' It is Protected so forms derived from this one can set it.
    ''' </summary>
    Protected IsProjectGroupLocked As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations work before a logo is
    ''' chosen.
    ''' </summary>
    Protected LogoPath As String = String.Empty

    ''' <summary>
    ''' There is one logger per form type, created once and never replaced.
    ''' </summary>
    Private ReadOnly _logger As ILog = LogManager.GetLogger(GetType(ManagerEditForm))

    Private _insuranceTitle As String = String.Empty

#Region "Constructor and destructor"

    ''' <summary>
    ''' The screen view is reported only after InitializeComponent, so it carries the caption set
    ''' during initialization rather than an empty one.
    ''' </summary>
    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Добавляем все инициализирующие действия после вызова InitializeComponent().

        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose call releases the component container; a finalizer pass skips
        ' it. The container is Nothing when the form created no components, so it is checked
        ' first.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' The base call runs on both paths so the form's own handle and child controls are always
        ' released.
        MyBase.Dispose(disposing)
    End Sub

#End Region

    'Является обязательной для конструктора форм Windows Forms

    ''' <summary>
    ''' Unlike the other controls, this one is Private, so code outside this class cannot reach the
    ''' photo box directly.
    ''' </summary>
    Private WithEvents pbManagerPhoto As System.Windows.Forms.PictureBox

End Class
End Namespace
