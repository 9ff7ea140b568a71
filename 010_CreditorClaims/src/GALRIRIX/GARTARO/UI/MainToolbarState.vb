' View model set as the toolbar's DataContext. It wraps the shared GartaroState and raises change
' notifications so bindings re-read IsProcedureSelected after Refresh and the manager photo after
' SetPhoto.
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
Public Class MainToolbarState
    Inherits NotifyPropertyChanged

    Private _gartaroState As GartaroState

    ''' <summary>
    ''' This value is computed from shared state and has no setter, so bindings see a change only
    ''' after Refresh raises the notification.
    ''' </summary>
    Public ReadOnly Property IsProcedureSelected() As Boolean
        Get
            Return _gartaroState.ManProcId <> Guid.Empty
        End Get
    End Property

    Private _managerPhoto As ImageSource
    Public Property ManagerPhoto As ImageSource
        Get
            Return _managerPhoto
        End Get
        Set(value As ImageSource)
            _managerPhoto = value
            OnPropertyChanged("ManagerPhoto")
        End Set
    End Property

    Public Sub New(gartaroState As GartaroState)
        _gartaroState = gartaroState
    End Sub

    Public Sub SetPhoto(bytes() As Byte)
        Dim ms = New MemoryStream(bytes)
        Dim img = New BitmapImage()
        img.BeginInit()
        ' Rewinds the stream before the bitmap decodes from it.
        ms.Seek(0, SeekOrigin.Begin)
        img.StreamSource = ms
        img.EndInit()
        ManagerPhoto = img
    End Sub

    Public Sub Refresh()
        OnPropertyChanged("IsProcedureSelected")
    End Sub
End Class
End Namespace
