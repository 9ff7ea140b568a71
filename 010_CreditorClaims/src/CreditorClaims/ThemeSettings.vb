Namespace CreditorClaims

''' <summary>
''' The colours and lines the main form draws its panels with.
''' </summary>
Public Class ThemeSettings

    Private Shared ReadOnly _instance As New ThemeSettings()

    Public Shared ReadOnly Property Instance As ThemeSettings
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>The colour of a panel's border line.</summary>
    Public Property BorderColor As Color = SystemColors.ControlDark

    ''' <summary>The width of a panel's border line, in pixels.</summary>
    Public Property BorderWidth As Integer = 1

End Class

End Namespace
