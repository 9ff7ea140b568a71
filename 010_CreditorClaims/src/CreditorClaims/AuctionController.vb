' Handles the auction section's commands and serves the bidding JSON, lot deletion, trade messages
' and proposal documents that the browser view asks for. One shared instance is kept, replaced by
' every constructor call. The data methods work through the AuctionAdapter cached in the current
' content view's AuctionViewState, and after a save or delete they replace that cache with a
' freshly loaded adapter. Proposal documents are written as HTML into the procedure's storage
' folder, turned into a .doc and opened in Word, with path checks keeping both the subfolder and
' the file inside that storage folder.
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Auction
Imports GALRIRIX.GARTARO.Model.Interfaces.Imports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Interop
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Model
Imports Xceed.Grid

Namespace CreditorClaims
    Public Class AuctionController
        Inherits SectionController
        Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AuctionController))
        ''' <summary>
        ''' Shared across the application; whichever AuctionController was constructed last is what
        ''' AuctionControllerInstance returns.
        ''' </summary>
        Private Shared mAuctionControllerInstance As AuctionController = Nothing

        Public Shared Sub CreateInstance(view As IView)
            mAuctionControllerInstance = New AuctionController(view)
        End Sub

        Public Sub New(view As IView)
            MyBase.New(view)
            mAuctionControllerInstance = Me
        End Sub

        Public Shared Property AuctionControllerInstance As AuctionController
            Get
                Return mAuctionControllerInstance
            End Get
            Set(value As AuctionController)
                mAuctionControllerInstance = value
            End Set
        End Property

        Public Overrides Function EnabledCommand(commandName As String) As Boolean
            Return MyBase.EnabledCommand(commandName)
        End Function

        Public Overrides Sub DoCommand(commandName As String)
            If Not EnabledCommand(commandName) Then
                Exit Sub
            End If
            ' The wait cursor is set before the Try so that the Finally restores it on every path,
            ' including the early exit and exceptions, which are shown in an error box rather than
            ' rethrown.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Commands whose name begins with FillFromOld are swallowed here and never reach
                ' the base controller.
                If commandName.StartsWith(CommandNames.FillFromOldName) Then
                    Exit Sub
                End If
                Select Case commandName
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Overrides Sub DoCommand(commandName As String, parameter As Object)
            If Not EnabledCommand(commandName) Then
                Exit Sub
            End If
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandName
                    ' LClick is not passed on to the base; a parameter that is not a DataCell
                    ' makes the cast throw, and the Catch reports it in an error box.
                    Case "LClick"
                        Dim cell As DataCell = DirectCast(parameter, DataCell)
                    Case Else
                        MyBase.DoCommand(commandName)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {}

            End Get
        End Property

        Private ReadOnly Property CurrentState As AuctionViewState
            Get
                Return CType(GARTAROState.ContentView.ContentViewState, AuctionViewState)
            End Get
        End Property

        Public Function GetAuctionJson() As String
            ' Prefers the cached adapter and falls back to the state's Adapter property, which
            ' fills the cache only when it is empty.
            Dim auctionSource = CurrentState.AuctionSourceCache
            If auctionSource Is Nothing Then
                auctionSource = DirectCast(CurrentState.Adapter, AuctionAdapter)
            End If
            Return auctionSource.Json
        End Function

        ''' <summary>
        ''' Writes the JSON through a new adapter for the current manager procedure, then reloads
        ''' the cache through LoadBiddings; when no manager-procedure row exists nothing is written,
        ''' and the previously cached adapter, if any, is reloaded instead.
        ''' </summary>
        Public Sub SaveBiddings(val As String)
            Dim auctionSource = CurrentState.AuctionSourceCache
            Dim manProcDS = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            If manProcDS.ManagerProcedure.Count > 0 Then
                ' An empty list is stored as an empty string; the reload below then turns it into
                ' "null", so saving "[]" leaves the page reading "null".
                If val.Equals("[]") Then
                    val = String.Empty
                End If
                manProcDS.ManagerProcedure(0).json_biddings = val
                auctionSource = New AuctionAdapter(GARTAROState.ManProcId)
                auctionSource.Json = val
                auctionSource.UpdateToDB()
            End If
            If auctionSource IsNot Nothing Then
                LoadBiddings(auctionSource.AuctionID.ToString())
            End If
        End Sub

        Public Sub ReloadAuction(val As String)
            CurrentState.SetAuctionAdapter(CurrentState.AuctionSourceCache)
        End Sub

        Public Sub ReloadBiddings(val As String)
            Dim auctionSource = CurrentState.AuctionSourceCache
            If auctionSource IsNot Nothing Then
                LoadBiddings(auctionSource.AuctionID.ToString)
            End If
        End Sub

        Public Function LoadBiddings(auction_id As String) As String
            ' Always replaces the cached adapter with a new one for the given id, so later calls
            ' see freshly loaded data; auction_id must be a valid GUID string or the Guid
            ' constructor throws.
            CurrentState.SetAuctionAdapter(New AuctionAdapter(New Guid(auction_id)))
            ' An empty Json becomes the JSON literal null, so the page's script always receives
            ' text it can parse.
            If CurrentState.AuctionSourceCache.Json.Equals("") Then
                CurrentState.AuctionSourceCache.Json = "null"
            End If
            Return CurrentState.AuctionSourceCache.Json
        End Function

        Public Function GetKMObjects(auction_id As Guid) As String
            ' This lookup and GetProcedureData read the cached adapter, so they rely on an earlier
            ' LoadBiddings, SaveBiddings or SetAuctionAdapter having filled it.
            Return CurrentState.AuctionSourceCache.GetKMObject(auction_id)
        End Function

        Public Function GetProcedureData(auction_id As Guid) As String
            Return CurrentState.AuctionSourceCache.GetProcedureData(auction_id)
        End Function

        Public Sub PostTradeMessage(message As String)
            Efir.PostTradeMessage(CreditorClaims.GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, message)

        End Sub

        ''' <summary>
        ''' Parses the stored biddings and the lot to remove with JavaScriptSerializer and lets a
        ''' new adapter for the manager procedure apply the deletion; the cache is then reloaded
        ''' from that adapter's AuctionID.
        ''' </summary>
        Public Sub DeleteLot(lotJson As String)
            Dim auctionControl = CurrentState.AuctionSourceCache
            Dim mpDS = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            If mpDS.ManagerProcedure.Count > 0 Then
                Dim biddingsJson = mpDS.ManagerProcedure(0).json_biddings
                Dim js As New JavaScriptSerializer
                Dim resModel = js.DeserializeObject(biddingsJson)
                Dim resNewModel = js.DeserializeObject(lotJson)
                auctionControl = New AuctionAdapter(GARTAROState.ManProcId)
                auctionControl.DeleteLot(resModel, resNewModel)
            End If
            LoadBiddings(auctionControl.AuctionID.ToString)
        End Sub

        Public Sub ShowDocumentDialog()
            Dim manProcDS = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            Dim actionId As Guid = New Guid("{0000284F-0000-0000-0000-000000000000}")
            Dim actionCriteria As Guid = New Guid("{00000474-0000-0000-0000-000000000000}")
            Try
                ' Fixed identifiers select the document group entry and only the first match is
                ' used; when none is found, the index access throws and the Catch shows a
                ' not-found alert.
                Dim itms = DocumentGroupValuesBO.GetByDocumentIdAndActionID(actionId, actionCriteria)
                Dim xm = itms.DocumentGroupValues(0)
                Dim docDef = New DocumentGenerationForm(GARTAROState.ManProcId, xm.action_id, xm.document_id, CType(View, Form), True, Nothing, Nothing, "")
                docDef.ShowDialog(CType(View, Form))
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try
        End Sub

        Public Sub CreateProposalDocument(content As String, documentName As String, auction_id As Guid, contractor_id As Guid)
            ' One fixed document title opens the document generation dialog instead of saving the
            ' page content.
            If documentName.Equals("Заявка-договор на публикацию") Then
                ShowDocumentDialog()
            Else
                ' For an OFFER-type procedure and a second fixed title, an information alert is
                ' shown first, and generation then continues as usual.
                If ManagerProcedureBO.GetByManProcId(auction_id).ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.OFFER)) AndAlso documentName.Equals("Положение о торгах") Then
                    Alert.Info(Nothing, "Документ не предусматривает публикацию сообщения о торгах в газете «Коммерсантъ». При необходимости внесите в раздел 9 Положения соответствующую информацию")
                End If
                Dim storageFolder As String = FileStorageBO.GetFolderByManProcId(GARTAROState.ManProcId, Nothing)
                Dim folder As String = Path.Combine(storageFolder, documentName)
                Dim nowDate As String = DateTime.UtcNow.ToString("yyyyMMdd")
                ' documentName is combined into a path, so a name with ".." segments or a rooted
                ' path could resolve outside the storage folder; such names are logged and no
                ' document is created.
                If Not IsPathInsideFolder(storageFolder, folder) Then
                    _log.DebugFormat("Недопустимое имя документа {0}", documentName)
                    Exit Sub
                End If
                Try
                    If Directory.Exists(folder) = False Then
                        _log.DebugFormat("Директория отсутствует. Создаю директорию {0}", folder)
                        Directory.CreateDirectory(folder)
                    End If
                Catch exc As Exception
                    _log.DebugFormat("Не удается создать директорию {0}. {1}", folder, exc.Message)
                End Try

                Dim deptor = DeptorBO.GetById(contractor_id).Deptor(0)

                Dim folderOnDisk As String = folder

                ' The name joins documentName, the debtor name with double quotes removed and the
                ' UTC date as yyyyMMdd, as "name debtor-date"; the extension is added later.
                Dim fileName As String = String.Format("{0} {1}-{2}", documentName, Replace(deptor.name, """", ""), nowDate)

                Dim filePathObj As String = Path.Combine(folderOnDisk, fileName)
                If Not IsPathInsideFolder(storageFolder, filePathObj) Then
                    _log.DebugFormat("Недопустимое имя файла {0}", fileName)
                    Exit Sub
                End If
                Dim filesLike = filePathObj & ".doc"
                ' Only an existing .doc counts as a clash; the suffix is the number of files whose
                ' path contains the base name, so the first clash gives "(1)" and, with that file
                ' also present, the next gives "(2)".
                If File.Exists(filesLike) Then
                    Dim addString As String = String.Format("({0})", CountFilesByName(folderOnDisk, fileName))
                    fileName = fileName & addString
                    filePathObj = Path.Combine(folderOnDisk, fileName)
                End If
                ' The HTML is written as UTF-8, overwriting any file of the same name; a write
                ' failure is only logged, and the steps below still run.
                Dim sw As StreamWriter = New StreamWriter(filePathObj & ".html", False, Encoding.UTF8)

                Try
                    _log.DebugFormat("Начинаю запись в файл {0}", filePathObj & ".html")
                    sw.Write(content)
                    sw.Dispose()
                Catch exc As Exception
                    _log.DebugFormat("Неудалось записать данныe в файл {0} {1}", filePathObj & ".html", exc.Message)
                End Try

                ' With AGenerateDocsInHtml off, the HTML is converted by ComBO.HtmlToWord;
                ' otherwise it is only renamed to .doc. Any leftover .html is then deleted before
                ' the .doc is opened.
                If Settings.Instance.AGenerateDocsInHtml = False Then
                    ComBO.HtmlToWord(filePathObj & ".html", False)
                Else
                    File.Move(filePathObj & ".html", filePathObj & ".doc")
                End If
                If File.Exists(filePathObj & ".html") Then
                    File.Delete(filePathObj & ".html")
                End If
                ComBO.OpenWordDocument(filePathObj & ".doc", False, False, False, False, False, "")

            End If
        End Sub

        ''' <summary>
        ''' Resolves both paths to full form and trims trailing separators before a case-insensitive
        ''' comparison; appending a separator to the base stops C:\Store2 from matching base
        ''' C:\Store, while C:\Store\Doc matches and C:\Store\..\Other, which resolves to C:\Other,
        ''' does not. An empty base means the current directory.
        ''' </summary>
        Private Shared Function IsPathInsideFolder(baseFolder As String, target As String) As Boolean
            Dim basePath As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim targetPath As String = Path.GetFullPath(target).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            If String.Equals(targetPath, basePath, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            Return targetPath.StartsWith(basePath & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Returns the count as text because it goes straight into the "(n)" suffix; matching is a
        ''' substring test on each full file path.
        ''' </summary>
        Private Function CountFilesByName(ByRef folder As String, ByRef filename As String) As String
            Dim matches As New List(Of String)()
            Dim filePaths As String() = Directory.GetFiles(folder)
            For i As Integer = 0 To filePaths.Length - 1
                If filePaths(i).Contains(filename) Then
                    matches.Add(filePaths(i))
                End If
            Next
            Return matches.Count.ToString()
        End Function

    End Class
End Namespace
