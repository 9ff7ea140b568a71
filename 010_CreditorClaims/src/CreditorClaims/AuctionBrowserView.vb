' Hosts the auction web page in an embedded browser and exposes this view's public members to the
' page's script, so script calls come back here and go to the shared AuctionController together
' with the debtor, procedure and manager-procedure IDs held in GARTAROState. LoadView sets up the
' scripting object and navigates only when those IDs are set. The controller then reads and writes
' bidding JSON through the AuctionViewState it keeps. Opening links and the permission check are
' answered here directly.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.SharpUtils
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Auction
Imports GALRIRIX.GARTARO.WebForms.Helpers

Namespace CreditorClaims
    ''' <summary>
    ''' COM visibility is needed for the instance to be assigned as a WebBrowser ObjectForScripting,
    ''' which is what lets page script call the public methods below.
    ''' </summary>
    <ComVisible(True)> _
    Public Class AuctionBrowserView
        Inherits BrowserContentView
        Implements IUserPermissionChecker, IAuctionExternal
        Protected Overrides Property Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AuctionBrowserView))
        ''' <summary>
        ''' A second browser owned by this view; it is released in Dispose when disposing is true.
        ''' </summary>
        Private mBrowser As WebBrowser = New WebBrowser()

        Public Overrides Sub LoadView(beforeSelect As Boolean)
            ' Both browsers get this view as their scripting object before any navigation, so
            ' script on a loaded page can reach the callbacks.
            _browser.ObjectForScripting = Me
            mBrowser.ObjectForScripting = Me
            ' The page is shown only when debtor, manager procedure and procedure are all
            ' selected; if any of them is Guid.Empty the browser is hidden and the toolbar is not
            ' initialised.
            If GARTAROState.DebtorID <> Guid.Empty AndAlso GARTAROState.ManProcId <> Guid.Empty AndAlso GARTAROState.ProcedureID <> Guid.Empty Then
                _browser.Visible = True
                _browser.Navigate(PathHelper.BiddingHtmlPath)
                InitToolbar()
            Else
                _browser.Visible = False
            End If

        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mBrowser.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' The getter returns the shared controller instance whatever was assigned through the
        ''' setter, so this view talks to whichever AuctionController was created last.
        ''' </summary>
        Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
            Get
                Return AuctionController.AuctionControllerInstance
            End Get
            Set(value As GALRIRIX.Common.UI.Base.IController)
                MyBase.Controller = value
            End Set
        End Property

        Private ReadOnly Property AuctionController As AuctionController
            Get
                Return DirectCast(Controller, AuctionController)
            End Get
        End Property

        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New AuctionViewState(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return DirectCast(State, AuctionViewState)
            End Get
        End Property

        Public Overrides Function GetViewName() As String
            Return "SAuction"
        End Function

        Public Overrides Sub SaveToGARTARO(val As String)
            AuctionController.SaveBiddings(val)
        End Sub


        Public Overrides Function GetViewContent() As String
            AuctionController.GetAuctionJson()
            Return ""
        End Function

        Public Sub global_external_GARTARO_SaveBiddings(val As String) Implements IAuctionExternal.global_external_GARTARO_SaveBiddings
            AuctionController.SaveBiddings(val)
        End Sub

        Public Function global_external_GARTARO_LoadBiddings() As String Implements IAuctionExternal.global_external_GARTARO_LoadBiddings
            ' The current manager-procedure ID is passed as the auction id, so the controller
            ' builds a fresh adapter for it and returns its JSON, or "null" when that JSON is
            ' empty.
            Return AuctionController.LoadBiddings(GARTAROState.ManProcId.ToString)
        End Function

        Public Function global_external_GARTARO_GetKMObjects() As String Implements IAuctionExternal.global_external_GARTARO_GetKMObjects
            Return AuctionController.GetKMObjects(GARTAROState.ManProcId)
        End Function

        Public Function global_external_GARTARO_GetProcedureData() As String _
            Implements IAuctionExternal.global_external_GARTARO_GetProcedureData
            Return AuctionController.GetProcedureData(GARTAROState.ManProcId)
        End Function

        Public Sub openBiddingProposalToWord(content As String, documentName As String)
            AuctionController.CreateProposalDocument(content, documentName, GARTAROState.ManProcId, GARTAROState.DebtorID)
        End Sub

        Public Sub ajax(args As Object)
            Dim helper = New AuctionAjaxHelper(_browser, args)
        End Sub

        Public Sub messageToEfrsb(message As String)
            AuctionController.PostTradeMessage(message)
        End Sub
        Public Sub deleteLot(lotJson As String)
            AuctionController.DeleteLot(lotJson)
        End Sub

        Public Sub OnCreateNewAuction() Implements IAuctionExternal.OnCreateNewAuction
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.SA_BiddingOnlineTrading)
        End Sub


        Public Sub OpenUrl(val As String) Implements IAuctionExternal.OpenUrl
            If Not String.IsNullOrEmpty(val) Then
                If val.StartsWith("https://") OrElse val.StartsWith("http://") Then
                    Process.Start(val)
                End If
            End If
        End Sub


        Public Function IsOperationAvailable(val As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            ' Outside enterprise mode every operation is allowed; otherwise the answer comes from
            ' the permission checker for the current user and project group.
            If Not Common.g_IsEnterprise Then Return True
            Return _
                GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser,
                                                                          GARTAROState.ProjectGroup,
                                                                          val)
        End Function

    End Class


End Namespace
