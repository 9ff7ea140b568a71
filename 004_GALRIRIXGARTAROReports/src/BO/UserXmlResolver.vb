' Resolves XML resources: a URI with the tmp scheme opens the file named by its host, read-only,
' from the configured temp folder, and every other URI goes to the base XmlUrlResolver.
Imports System.IO
Imports System.Xml
Imports System.Net


Namespace BO
Public Class UserXmlResolver
    Inherits XmlUrlResolver

#Region " Fields "

#End Region  ' Fields

#Region " Properties "

    ''' <summary>
    ''' Any credentials assigned here are discarded and nothing is stored.
    ''' </summary>
    Public Overrides WriteOnly Property Credentials() As ICredentials
        Set(ByVal Value As ICredentials)
            ' do nothing...
        End Set
    End Property


#End Region  ' Properties

#Region " Constructors "

#End Region  ' Constructors

#Region " Methods "

    Public Overrides Function GetEntity(ByVal absoluteUri As System.Uri, ByVal role As String, ByVal ofObjectToReturn As System.Type) As Object
        If absoluteUri.Scheme = "tmp" Then
            ' A missing file throws here rather than falling back to the base resolver.
            Return New FileStream(Path.Combine(Common.Settings.Instance.TempFolder, absoluteUri.Host), FileMode.Open, FileAccess.Read, FileShare.Read)
        Else
            Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
        End If
    End Function

#End Region  ' Methods

End Class
End Namespace
