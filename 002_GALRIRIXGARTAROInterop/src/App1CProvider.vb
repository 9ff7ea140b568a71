Imports GALRIRIX.Interop.Application1C.Interfaces
Imports GALRIRIX.Interop.Application1C.Objects

Namespace GALRIRIX.GARTARO.Interop

    ''' <summary>
    ''' Opens 1C:Enterprise (the accounting infobase, in exclusive mode) for the estate import and
    ''' closes it again; Server1C is what the importers read from while it is open.
    ''' </summary>
    Public Class App1CProvider
        Implements IDisposable

        Private _server As IServer1C

        Public ReadOnly Property Server1C() As IServer1C
            Get
                Return _server
            End Get
        End Property

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return _server IsNot Nothing
            End Get
        End Property

        ''' <summary>Throws InitializeApp1CException when 1C is not installed or does not start.</summary>
        Public Sub OpenApp1C()
            Dim server As IServer1C
            Try
                server = New Server1C()
            Catch ex As ApplicationException
                Throw New InitializeApp1CException(ex.Message, ex)
            End Try
            ' A failed Initialize has already released the server object.
            If Not server.Initialize(False) Then
                Throw New InitializeApp1CException("Не удалось инициализировать объект 1С.Предприятие")
            End If
            _server = server
        End Sub

        Public Sub CloseApp1C()
            If _server Is Nothing Then Return
            _server.Dispose()
            _server = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseApp1C()
        End Sub

    End Class

    ''' <summary>1C:Enterprise could not be started for the import.</summary>
    Public Class InitializeApp1CException
        Inherits ApplicationException

        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub

    End Class

End Namespace
