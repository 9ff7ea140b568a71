Imports System.Xml

Namespace GALRIRIX.GARTARO.Interop
  ''' <summary>
  ''' Wraps one XML report file, loaded on the first access to Document.
  ''' </summary>
  Public Class XmlDoc

    Private _file As String
    Private _document As XmlDocument
    Private _Error As Exception
    Private yearCurrent As Integer = Integer.MinValue
    Private multiplierCurrent As Integer = Integer.MinValue

    Public Sub New(ByVal file As String)
      _file = file
    End Sub

    Public ReadOnly Property Document As XmlDocument
      Get
        ' If Load throws, the field already holds an empty document, so later reads return it
        ' without loading again.
        If _document Is Nothing Then
          _document = New XmlDocument
          _document.Load(_file)
        End If
        Return _document
      End Get
    End Property

    Public Property [Error]() As Exception
      Get
        Return _Error
      End Get
      Friend Set(ByVal value As Exception)
        _Error = value
      End Set
    End Property

    ''' <summary>
    ''' Свойство для получения в годе отчетности в XML-файле
    '''          Свойство стало нужно нам, т.к. в некоторых неконсолидированных файлах
    '''          нет данных о предыдущем периоде,  только год отчетности указан
    ''' </summary>
    Public ReadOnly Property Year As Integer
      Get
        ' If the node is missing or the year won't parse, the cache stays at MinValue. Year then
        ' returns Integer.MinValue and searches again on the next read.
        If yearCurrent = Integer.MinValue Then
          Dim nodes = Document.DocumentElement.ChildNodes
          ' Only direct children of the root are searched, and the name match ignores case.
          Dim node = nodes.Cast(Of XmlNode).FirstOrDefault(Function(n) n.Name.ToLower = "документ")
          Dim y As Integer
          ' A node without an ОтчетГод attribute gets Nothing from Attributes and falls through.
          If Not node Is Nothing AndAlso Not node.Attributes Is Nothing AndAlso _
             Not node.Attributes("ОтчетГод") Is Nothing AndAlso _
             Integer.TryParse(node.Attributes("ОтчетГод").Value, y) Then
            yearCurrent = y
          End If
        End If
        '
        Year = yearCurrent
        '
      End Get
    End Property

    ''' <summary>
    ''' Умножитель (тысячи или миллионы), а не год отчетности
    ''' </summary>
    Public ReadOnly Property Multiplier1C As Integer
      Get
        If multiplierCurrent = Integer.MinValue Then
          ' The 1000 default is cached before the file is searched, so a file lacking the node
          ' still yields 1000 and is not searched again.
          multiplierCurrent = 1000
          Dim nodes = Document.DocumentElement.ChildNodes
          Dim node = nodes.Cast(Of XmlNode).FirstOrDefault(Function(n) n.Name.ToLower = "документ")
          Dim y As Integer
          If Not node Is Nothing AndAlso Not node.Attributes Is Nothing AndAlso _
             Not node.Attributes("ОКЕИ") Is Nothing AndAlso _
             Integer.TryParse(node.Attributes("ОКЕИ").Value, y) Then
            ' Only ОКЕИ 385 maps to millions: "385" gives 1000000, and any other parsed code gives
            ' 1000.
            multiplierCurrent = If(y = 385, 1000000, 1000)
          End If

        End If
        '
        Multiplier1C = multiplierCurrent
        '
      End Get
    End Property

  End Class

End Namespace
