Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' The objects (forms, list controls) the program has seen, held by weak references so that
    ''' holding them keeps none of them alive; the references of collected objects are dropped as
    ''' new ones come. The open-forms task and the list controls share the one Instance.
    ''' </summary>
    Public NotInheritable Class WeakReferences

        Private Shared ReadOnly _instance As New WeakReferences()
        Private ReadOnly _list As New List(Of WeakReference)()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As WeakReferences
            Get
                Return _instance
            End Get
        End Property

        Public Sub Add(ByVal item As Object)
            SyncLock _list
                _list.RemoveAll(Function(r) Not r.IsAlive)
                _list.Add(New WeakReference(item))
            End SyncLock
        End Sub

        ''' <summary>True while the object is held (and alive).</summary>
        Public Function Contains(ByVal item As Object) As Boolean
            SyncLock _list
                Return _list.Any(Function(r) r.Target Is item)
            End SyncLock
        End Function

    End Class

End Namespace
