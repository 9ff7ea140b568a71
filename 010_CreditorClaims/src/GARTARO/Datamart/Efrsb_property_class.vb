Namespace gartaro.datamart
''' <summary>A class of property in the federal bankruptcy register's classification.</summary>
Public Class Efrsb_property_class
    Public Property code As String
    Public Property name As String

    Public Overrides Function ToString() As String
        Return String.Format("{0} {1}", code, name).Trim()
    End Function
End Class
End Namespace
