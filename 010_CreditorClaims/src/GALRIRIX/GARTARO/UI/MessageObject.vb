' Read-only view model over one MessagesRow. The public constructor reads the row once and stores
' the type, its readable description, a formatted creation date, the title and the read flag. The
' properties return those stored values, so later edits to the row do not show up here. The
' protected parameterless constructor leaves everything at defaults for subclasses such as
' EmptyMessageObject.
Imports System.ComponentModel
Imports GALRIRIX.Common.DataMap
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Data.MessagesDS

Namespace GALRIRIX.GARTARO.UI
    Public Class MessageObject
        Inherits NotifyPropertyChanged

        Private _messageRow As MessagesRow
        Private _type As MessageObjectType
        Private _readableType As String
        Private _dateCreated As String
        Private _title As String
        Private _isReaded As Boolean

        Public ReadOnly Property MessageRow As MessagesRow
            Get
                Return _messageRow
            End Get
        End Property

        Public ReadOnly Property [Type] As MessageObjectType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property ReadableType As String
            Get
                Return _readableType
            End Get
        End Property

        Public ReadOnly Property DateCreated As String
            Get
                Return _dateCreated
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return _title
            End Get
        End Property

        Public ReadOnly Property IsReaded As Boolean
            Get
                Return _isReaded
            End Get
        End Property

        Protected Sub New()
        End Sub

        Public Sub New(row As MessagesRow)
            _messageRow = row
            _type = CType(row.object_type, MessageObjectType)
            _readableType = CodeAndDescriptionAttribute.GetDescription(_type)
            ' Format "F" is the full date and long time pattern of the current culture, so the
            ' stored text depends on the thread culture at construction.
            _dateCreated = row.date_created.ToString("F")
            _title = row.title
            _isReaded = row.is_readed
        End Sub
    End Class
End Namespace
