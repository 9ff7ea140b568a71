' Holds numeric series for reports: dated values and named values, each kept in a CollectionBase
' subclass whose hooks accept only its own item type. Items enter through the typed Add, Insert
' and indexer members. The MinValue, MaxValue and, for named values, SumValue properties rescan
' the whole list on every read, so nothing is cached between changes. CrossValue separately groups
' receipts, variable cost and constant cost with a unit label.
Imports System.Text


''' <summary>
''' Mutable pair of a date and a value, exposed as public fields so callers can change either after
''' it is added to a series.
''' </summary>
Public NotInheritable Class DateValueItem

#Region " Fields "
    ''' <summary>
    ''' The parameterless constructor leaves the date as the day the item was created and the value
    ''' at 0.
    ''' </summary>
    Public [Date] As Date = Date.Today
    Public Value As Double = 0
#End Region  ' Fields


#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal ADate As Date, ByVal AValue As Double)
        [Date] = ADate
        Value = AValue
    End Sub

#End Region  ' Constructors

#Region " Methods "

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()
        ' The result is two lines joined by CRLF: the date in the current culture's short date
        ' pattern, then the value as Append formats a Double.
        sb.Append("Date: ").Append([Date].ToString("d")).Append(vbCrLf).Append("Value:   ").Append(Value)
        Return sb.ToString()
    End Function

#End Region  ' Methods

End Class

''' <summary>
''' Typed list of DateValueItem; the overridden hooks below turn any non-DateValueItem, Nothing
''' included, into an ArgumentException.
''' </summary>
Public NotInheritable Class DateValueSeries
    Inherits CollectionBase

#Region " Fields "

#End Region  ' Fields

#Region " Properties "

    Default Public Property Item(ByVal index As Integer) As DateValueItem
        Get
            ' An index outside 0 to Count-1 throws ArgumentOutOfRangeException; the cast cannot
            ' fail because the hooks admit only DateValueItem.
            Return DirectCast(Me.List(index), DateValueItem)
        End Get
        Set(ByVal Value As DateValueItem)
            Me.List(index) = Value
        End Set
    End Property

    Public ReadOnly Property MaxValue() As Double
        Get

            Dim current As DateValueItem
            ' An empty series returns Double.MinValue, and a NaN value never wins the comparison;
            ' for values 3, 7 and 5 the result is 7.
            Dim result As Double = Double.MinValue
            For Each current In Me.List
                If current.Value > result Then
                    result = current.Value
                End If
            Next
            Return result
        End Get

    End Property

    Public ReadOnly Property MinValue() As Double
        Get

            Dim current As DateValueItem
            ' An empty series returns Double.MaxValue, so an empty series reports MinValue above
            ' MaxValue.
            Dim result As Double = Double.MaxValue
            For Each current In Me.List
                If current.Value < result Then
                    result = current.Value
                End If
            Next
            Return result
        End Get

    End Property

#End Region  ' Properties

#Region " Constructors "

#End Region  ' Constructors

#Region " Methods "

    Public Function Add(ByVal item As DateValueItem) As Integer
        ' Returns the new item's index, which equals Count before the call.
        Return Me.List.Add(item)
    End Function

    Public Function Add(ByVal ADate As Date, ByVal AValue As Double) As Integer
        Return Me.List.Add(New DateValueItem(ADate, AValue))
    End Function

    Public Function IndexOf(ByVal value As DateValueItem) As Integer
        Return Me.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As DateValueItem)
        Me.List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As DateValueItem)
        ' CollectionBase throws ArgumentException when the item is not in the list; items are
        ' matched with Equals, which here is reference equality.
        Me.List.Remove(value)
    End Sub

    Public Sub SortByDate()

    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' TypeOf Nothing Is DateValueItem is False, so Nothing is rejected too; this keeps the Min
        ' and Max loops from meeting a null item.
        If TypeOf value Is DateValueItem = False Then
            Throw New ArgumentException("value must be of type DateValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If TypeOf value Is DateValueItem = False Then
            Throw New ArgumentException("value must be of type DateValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If TypeOf newValue Is DateValueItem = False Then
            Throw New ArgumentException("newValue must be of type DateValueItem.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before insert, set and remove, so it runs alongside the
    ''' specific hooks above.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If TypeOf value Is DateValueItem = False Then
            Throw New ArgumentException("value must be of type DateValueItem.")
        End If
    End Sub

#End Region  ' Methods

End Class

''' <summary>
''' Mutable pair of a name and a value, the named counterpart of DateValueItem.
''' </summary>
Public NotInheritable Class NameValueItem

#Region " Fields "
    Public Name As String = String.Empty
    Public Value As Double = 0
#End Region  ' Fields


#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal AName As String, ByVal AValue As Double)
        Name = AName
        Value = AValue
    End Sub

#End Region  ' Constructors

#Region " Methods "

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()
        ' For example, name "A" and value 2.5 give "Name: A", a CRLF, then "Value:   " and 2.5
        ' formatted by the current culture.
        sb.Append("Name: ").Append(Name).Append(vbCrLf).Append("Value:   ").Append(Value)
        Return sb.ToString()
    End Function

#End Region  ' Methods

End Class

''' <summary>
''' Typed list of NameValueItem; it rejects other types and Nothing exactly as DateValueSeries does.
''' </summary>
Public NotInheritable Class NameValueSeries
    Inherits CollectionBase

#Region " Fields "

#End Region  ' Fields

#Region " Properties "

    Default Public Property Item(ByVal index As Integer) As NameValueItem
        Get
            Return DirectCast(Me.List(index), NameValueItem)
        End Get
        Set(ByVal Value As NameValueItem)
            Me.List(index) = Value
        End Set
    End Property

    Public ReadOnly Property MaxValue() As Double
        Get

            Dim current As NameValueItem
            ' An empty series returns Double.MinValue.
            Dim result As Double = Double.MinValue
            For Each current In Me.List
                If current.Value > result Then
                    result = current.Value
                End If
            Next
            Return result
        End Get

    End Property

    Public ReadOnly Property MinValue() As Double
        Get

            Dim current As NameValueItem
            ' An empty series returns Double.MaxValue.
            Dim result As Double = Double.MaxValue
            For Each current In Me.List
                If current.Value < result Then
                    result = current.Value
                End If
            Next
            Return result
        End Get

    End Property

    Public ReadOnly Property SumValue() As Double
        Get

            Dim current As NameValueItem
            ' An empty series sums to 0; for values 2 and 3.5 the result is 5.5, and a single NaN
            ' makes the sum NaN.
            Dim result As Double = 0
            For Each current In Me.List
                result += current.Value
            Next
            Return result
        End Get

    End Property

#End Region  ' Properties

#Region " Constructors "

#End Region  ' Constructors

#Region " Methods "

    Public Function Add(ByVal item As NameValueItem) As Integer
        Return Me.List.Add(item)
    End Function

    Public Function Add(ByVal AName As String, ByVal AValue As Double) As Integer
        ' Wraps the name and value in a new item, so each call adds a distinct object even when
        ' the name repeats.
        Return Me.List.Add(New NameValueItem(AName, AValue))
    End Function

    Public Function IndexOf(ByVal value As NameValueItem) As Integer
        Return Me.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As NameValueItem)
        Me.List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As NameValueItem)
        Me.List.Remove(value)
    End Sub

    Public Sub SortByName()

    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Duplicate names are allowed; only the type is checked.
        If TypeOf value Is NameValueItem = False Then
            Throw New ArgumentException("value must be of type NameValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If TypeOf value Is NameValueItem = False Then
            Throw New ArgumentException("value must be of type NameValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If TypeOf newValue Is NameValueItem = False Then
            Throw New ArgumentException("newValue must be of type NameValueItem.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If TypeOf value Is NameValueItem = False Then
            Throw New ArgumentException("value must be of type NameValueItem.")
        End If
    End Sub

#End Region  ' Methods

End Class

''' <summary>
''' Plain container for a cost breakdown with a unit label; its values are not checked, so negative
''' or zero costs are accepted.
''' </summary>
Public Class CrossValue
    Public Receipts As Double = 0
    Public VariableCost As Double = 0
    Public ConstantCost As Double = 0
    ''' <summary>
    ''' The only constructor always overwrites this default with its Unit argument.
    ''' </summary>
    Public Unit As String = "руб."

    Public Sub New(ByVal Receipts As Double, ByVal VariableCost As Double, ByVal ConstantCost As Double, ByVal Unit As String)
        ' The parameters share the fields' names, so Me is needed to reach the fields.
        Me.Receipts = Receipts
        Me.VariableCost = VariableCost
        Me.ConstantCost = ConstantCost
        Me.Unit = Unit
    End Sub

End Class
