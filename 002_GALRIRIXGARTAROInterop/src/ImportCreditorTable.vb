' Describes one register table to import: its keyword, its title and its header descriptors
' (Hand), each a String() whose element 0 is the header text and whose element 1 is the field
' keyword. It also carries the creditor flag that GetTables passes in. CompareHand fills
' HandsIndex, and IsEmpty reports whether Rows holds any entries.
Namespace GALRIRIX.GARTARO.Interop

    Public Class ImportCreditorTable
#Region "Properties "

        Public Creditor As Boolean = False

        Public KeyWord As String = String.Empty
        Public Description As String = String.Empty
        Public Hand As Array = Nothing
        Public Rows As New ArrayList
        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return Me.Rows.Count = 0
            End Get
        End Property
        Public StartRowIndex As Integer = -1
        Public StartColumnIndex As Integer = -1

        Public HandsIndex As New ArrayList
        Public IsFilled As Boolean = False

#End Region

        Public Sub New(ByVal keyWord As String, ByVal description As String, ByVal hand As Array, ByVal creditor As Boolean)
            Me.KeyWord = keyWord
            Me.Description = description
            Me.Hand = hand
            Me.Creditor = creditor
        End Sub
    End Class


End Namespace
