' Extends the base Action with settings used only by the toolbar; every constructor just forwards
' to the matching base overload. ToolBarHelperGARTARO reads IsAdd to choose the Custom*Add item
' kinds, IsVisibleText to show the title on the button instead of as a tooltip, and FontStyle for
' the item font.
Imports GALRIRIX.Common.UI


''' <summary>
''' Action with toolbar-only settings read by ToolBarHelperGARTARO.
''' </summary>
Public Class ActionToolbar
    Inherits GALRIRIX.Common.UI.Base.Action


    Public Property IsAdd() As Boolean

    Public Property IsVisibleText() As Boolean

    ''' <summary>
    ''' True by default; only CustomToolAdd receives it, and only for IsAdd tool buttons.
    ''' </summary>
    Public Property IsPrintPlus As Boolean = True

    ''' <summary>
    ''' Left unset it is Regular, so LoadText then resets the item font to a regular style.
    ''' </summary>
    Public Property FontStyle As FontStyle

    Public Sub New(ByVal command As String)
        MyBase.New(command)
    End Sub 'New

    Public Sub New(ByVal command As String, ByVal title As String)
        MyBase.New(command, title)
    End Sub

    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String)
        MyBase.New(command, title, imageName)
    End Sub

    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, _
                   ByVal actionType As Base.ActionTypes)
        MyBase.New(command, title, imageName, actionType)
    End Sub

    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, _
                        ByVal actionType As Base.ActionTypes, ByVal ParamArray subActions As Base.Action())
        MyBase.New(command, title, imageName, actionType, subActions)
    End Sub 'New

    Public Sub New(ByVal command As String, ByVal title As String, ByVal imageName As String, _
                   ByVal shortcut As System.Windows.Forms.Shortcut)
        MyBase.New(command, title, imageName, shortcut)
    End Sub

End Class
