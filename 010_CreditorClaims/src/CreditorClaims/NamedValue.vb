' Holds a name and a value that is always stored as one string, with typed views that convert on
' every get and set. Only Name and AsString serialize to XML, because the typed views carry
' XmlIgnore. Typed getters never throw; text that cannot be parsed yields a fixed fallback.
Namespace CreditorClaims
Public Class NamedValue
    ''' <summary>
    ''' Leaves name and value empty, which gives XmlSerializer the parameterless constructor it
    ''' needs to create instances.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Each typed constructor goes through the matching setter, so the value is stored in the same
    ''' string form the getters parse.
    ''' </summary>
    Sub New(ByVal name As System.String, ByVal value As System.String)
        Me._name = name
        Me.AsString = value
    End Sub

    Sub New(ByVal name As System.String, ByVal value As System.Boolean)
        Me._name = name
        Me.AsBoolean = value
    End Sub

    Sub New(ByVal name As System.String, ByVal value As System.Int32)
        Me._name = name
        Me.AsInteger = value
    End Sub

    Sub New(ByVal name As System.String, ByVal value As System.Double)
        Me._name = name
        Me.AsDouble = value
    End Sub

    Sub New(ByVal name As System.String, ByVal value As System.DateTime)
        Me._name = name
        Me.AsDateTime = value
    End Sub

    Private _name As String = System.String.Empty
    Public Property Name() As System.String
        Get
            Return _name
        End Get
        Set(ByVal value As System.String)
            _name = value
        End Set
    End Property

    Private _value As String = System.String.Empty
    Public Property AsString() As System.String
        Get
            Return _value
        End Get
        Set(ByVal value As System.String)
            _value = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property AsBoolean() As System.Boolean
        Get
            Try
                ' Boolean.Parse accepts "True" or "False" in any letter case, with surrounding
                ' whitespace. Anything else, including an empty value, reads as False.
                Return System.Boolean.Parse(_value)
            Catch
                Return False
            End Try
        End Get
        Set(ByVal value As System.Boolean)
            _value = value.ToString()
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property AsInteger() As System.Int32
        Get
            Try
                ' Empty, non-numeric or out-of-range text reads as 0; for example, "3000000000"
                ' exceeds Int32 and returns 0.
                Return System.Int32.Parse(_value)
            Catch
                Return 0
            End Try
        End Get
        Set(ByVal value As System.Int32)
            _value = value.ToString()
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property AsDouble() As System.Double
        Get
            Try
                ' Both Parse and ToString use the current culture, so text that does not parse
                ' under it reads as 0.
                Return System.Double.Parse(_value)
            Catch
                Return 0R
            End Try
        End Get
        Set(ByVal value As System.Double)
            _value = value.ToString()
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property AsDateTime() As System.DateTime
        Get
            Try
                ' Parses with the same format string the setter writes, using the current culture.
                ' On failure, including an empty value, it returns the current time, so repeated
                ' reads can differ.
                Return System.DateTime.ParseExact(_value, "yyyyMMdd hh:mm:ss", Nothing)
            Catch
                Return System.DateTime.Now
            End Try
        End Get
        Set(ByVal value As System.DateTime)
            _value = value.ToString("yyyyMMdd hh:mm:ss")
        End Set
    End Property

    ''' <summary>
    ''' Produces two lines, the name and then the value, separated by a CRLF.
    ''' </summary>
    Public Overrides Function ToString() As System.String
        Dim builder As New System.Text.StringBuilder()
        builder.Append("Name:   ").Append(_name).Append(vbCrLf).Append("Value: ").Append(_value)
        Return builder.ToString()
    End Function
End Class
End Namespace
