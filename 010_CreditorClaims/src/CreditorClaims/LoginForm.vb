' A welcome window that, once loaded, removes its designer-built controls and shows only a hosted
' FormPreloadUI element filling the form. It then centres itself on the screen that holds its
' window handle. The constructor that takes project groups runs the default constructor first and
' then keeps the given array.
Imports GALRIRIX.GARTARO.UI

Namespace CreditorClaims
Partial Public Class LoginForm
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LoginForm))

    Private Shared loaded As Boolean = False
    Public IsInitialized As Boolean = True
    Private preloadHost As New System.Windows.Forms.Integration.ElementHost
    Private preloadUI As GALRIRIX.GARTARO.UI.FormPreloadUI
    ''' <summary>
    ''' Starts as an empty array, so it is Nothing only if a caller passes Nothing to the array
    ''' constructor.
    ''' </summary>
    Private ableProjectGroups() As String = New String() {}

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Сделать приветственное окно с заданными группами ПУА (если пусто - то с только с общераспространенными ПУА)
    ''' </summary>
    ''' <param name="ableProjectGroup">заданные группы ПУА</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ableProjectGroup() As String)
        Me.New()
        ableProjectGroups = ableProjectGroup
    End Sub

    Private Sub InitializePreloadHost()
        preloadUI = New GALRIRIX.GARTARO.UI.FormPreloadUI
        preloadHost.Child = preloadUI
        preloadHost.Dock = DockStyle.Fill
        ' Clearing before adding leaves the host as the form's only control.
        Me.Controls.Clear()
        Me.Controls.Add(preloadHost)
    End Sub

    Private Sub LoginForm_Load(ByVal ableProjectGroup As Object, ByVal e As EventArgs) Handles MyBase.Load
        'Инициализация элемента загрузки
        Me.InitializePreloadHost()

        'Центрирование на активном мониторе
        Dim focusableScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromHandle(Me.Handle)
        ' Integer division centres the form; for a screen at left 1920 and width 1920 with an
        ' 800-pixel form, Left becomes 1920 + 560 = 2480.
        Me.Left = focusableScreen.Bounds.Left + (focusableScreen.Bounds.Width - Me.Width) \ 2
        Me.Top = focusableScreen.Bounds.Top + (focusableScreen.Bounds.Height - Me.Height) \ 2

    End Sub
End Class
End Namespace
