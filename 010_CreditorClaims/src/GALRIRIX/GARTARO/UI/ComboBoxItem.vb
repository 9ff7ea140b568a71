' Combo-box entry pairing a display title with a Guid id, raising PropertyChanged through the
' shared NotifyPropertyChanged base so bound views refresh. Id and Title notify on every set,
' IsCurrent can change only through SetIsCurrent, and the constructor fills fields directly, so
' building an item raises no events.
Imports System.ComponentModel

Namespace GALRIRIX.GARTARO.UI
    Public Class ComboBoxItem
        Inherits NotifyPropertyChanged

        Private _id As Guid
        Private _title As String
        Private _isCurrent As Boolean

        Public Property Id() As Guid
            Get
                Return _id
            End Get
            Set(value As Guid)
                _id = value
                OnPropertyChanged("Id")
            End Set
        End Property

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                _title = value
                OnPropertyChanged("Title")
            End Set
        End Property

        Public ReadOnly Property IsCurrent As Boolean
            Get
                Return _isCurrent
            End Get
        End Property

        Public Sub New(itemTitle As String, itemId As Guid)
            Me._title = itemTitle
            Me._id = itemId
        End Sub

        ''' <summary>
        ''' With no argument this clears the flag, and the notification fires even when the value is
        ''' unchanged.
        ''' </summary>
        Public Sub SetIsCurrent(Optional current As Boolean = False)
            _isCurrent = current
            OnPropertyChanged("IsCurrent")
        End Sub
    End Class
End Namespace
