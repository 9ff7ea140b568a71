' Shows the selected procedure's property inventory as a browser page, and the page's script calls
' this control's public members. LoadView registers the control as the script object before it
' navigates. The page reads the inventory JSON through GetViewContent, which takes it from the
' view state's adapter, and writes edits back through SaveToGARTARO. Requests to open documents or
' Excel go to the shared PersonalItemController.
Imports System.Runtime.InteropServices
Imports GALRIRIX.GARTARO.Model.PersonalItem
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports CreditorClaims

Namespace Client
''' <summary>
''' The citizen's property list (the procedure's inventory, one JSON record in PersonalItem) as a
''' page: the page reads and saves the inventory and opens its documents and its Excel copy through
''' PersonalItemController. ComVisible lets the page script reach the public members.
''' </summary>
<ComVisible(True)>
Public Class PersonalItemListControl
    Inherits BrowserContentView

    Protected Overrides Property Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PersonalItemListControl))

    Public Overrides Sub LoadView(ByVal beforeSelect As Boolean)
        ' This is set before Navigate so that the page's script can reach this object as soon as
        ' the page loads.
        _browser.ObjectForScripting = Me
        ' With no procedure selected (ManProcId is Guid.Empty), the browser stays hidden and no
        ' page is loaded.
        _browser.Visible = GARTAROState.ManProcId <> Guid.Empty
        If _browser.Visible Then _browser.Navigate(PathHelper.GetPath("PersonalItemList/index.html"))
    End Sub

    Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
        Get
            Return PersonalItemController.PersonalItemControllerInstance
        End Get
        Set(ByVal value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New ContentState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return DirectCast(State, ContentState)
        End Get
    End Property

    Public Overrides Function GetViewName() As String
        Return "SPersonalItemList"
    End Function

    Public Overrides Function GetViewContent() As String
        ' Throws if the view state is not a ContentState or its adapter is not a
        ' PersonalItemAdapter.
        Return CType(CType(ContentViewState, ContentState).Adapter, PersonalItemAdapter).Json
    End Function

    Public Overrides Sub SaveToGARTARO(ByVal val As String)
        ' Saving uses a fresh adapter for the current procedure, not the adapter the view state
        ' reads from.
        Dim adapter = New PersonalItemAdapter(GARTAROState.ManProcId, Guid.Empty)
        adapter.Json = val
        adapter.UpdateToDB()
    End Sub

    Public Sub OpenDocument(ByVal documentId As String)
        PersonalItemController.PersonalItemControllerInstance.OpenDocument(documentId)
    End Sub

    Public Sub OpenHtmlInExcel(ByVal html As String)
        PersonalItemController.PersonalItemControllerInstance.OpenHtmlInExcel(html)
    End Sub
End Class
End Namespace
