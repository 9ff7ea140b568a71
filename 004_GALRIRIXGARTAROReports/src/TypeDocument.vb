' Holds the string names for the Word, Excel and system document kinds.
Imports System.Xml.Serialization

Public Class TypeDocument

    Public Const Word As String = "word"
    Public Const Excel As String = "excel"
    Public Const System As String = "system"

End Class
