' Notification counter label. Setting Count recomputes Text through GetWordMorpherByCount only
' when the value changes, yet raises PropertyChanged for both Count and Text on every set. Until
' Count first changes, Text keeps its initial value.
Imports GALRIRIX.GARTARO.Data.DBCommon

Namespace GALRIRIX.GARTARO.UI
    Public Class TopMessage
        Inherits NotifyPropertyChanged

        Private _text As String = "Уведомлений"
        Private _count As Integer

        Public Property Count() As Integer
            Get
                Return _count
            End Get
            Set(value As Integer)
                If _count <> value Then
                    _count = value
                    _text = GetWordMorpherByCount(Count, "Уведомление")
                End If
                OnPropertyChanged("Count")
                OnPropertyChanged("Text")
            End Set
        End Property

        Public ReadOnly Property Text As String
            Get
                Return _text
            End Get
        End Property

    End Class

End Namespace
