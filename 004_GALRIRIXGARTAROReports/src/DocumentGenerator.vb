' Adds shared helpers to BaseGenerator and defines DocumentGenerator, which adds action reports to
' the parameter XML and stores parameter values once generation ends. The image helpers pass this
' instance's ImageList and SupportFolderName to GeneratorUtil, so tags, manifest and logo all work
' from the same collected image list. DocumentGenerator's constructors pass the identifying Guids
' to the base class. They also set ActionID, AuthorID and optionally UseDealOnPage, which the
' later overrides read.
Option Explicit On

Imports System.Xml
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports log4net


Partial Public MustInherit Class BaseGenerator

    ''' <summary>
    ''' Converts the Guid to a Long with Util.ConvertGuidToLong and checks it against a fixed list.
    ''' Array.IndexOf returns -1 when there is no match, so any id outside the list gives False, and
    ''' the list's order does not matter.
    ''' </summary>
    Public Shared Function IsDocWithNumbering(ByVal document_id As Guid) As Boolean

        Dim numberingDocs As Long() = _
                New Long() { _
                        50, _
                        54, _
                        76, _
                        107, _
                        108, _
                        109, _
                        186, _
                        187, _
                        207, _
                        208, _
                        221, _
                        163, _
                        188, _
                        190, _
                        429, _
                        430, _
                        433, _
                        434 _
                    }
        Return Array.IndexOf(numberingDocs, GALRIRIX.GARTARO.Common.Util.ConvertGuidToLong(document_id)) <> -1

    End Function

    ''' <summary>
    ''' Passes the instance's ImageList and SupportFolderName to GeneratorUtil, so each tag is tied
    ''' to the images this generator tracks.
    ''' </summary>
    Protected Function CreateImageTag(ByVal ImageFileName As String, ByVal width As Integer, ByVal height As Integer) As String
        Return GeneratorUtil.CreateImageTag(ImageFileName, width, height, ImageList, SupportFolderName)
    End Function

    ''' <summary>
    ''' Hands the collected ImageList, together with the document id, support folder and document
    ''' file name, to GeneratorUtil.WriteImageManifest.
    ''' </summary>
    Private Sub GenerateImages()
        GeneratorUtil.WriteImageManifest(Me.ImageList, Me.DocumentID, Me.SupportFolderName, Me.DocumentFileName)
    End Sub

    Private Function _WriteLogo() As String
        Return GeneratorUtil.WriteLogo(ManagerID, SupportFolderName, ImageList)
    End Function

    ''' <summary>
    ''' Takes the XmlDocument by reference and a PropsRow, and returns the node built for that
    ''' parameter.
    ''' </summary>
    Public Delegate Function CreateParamNode(ByRef xmldom As XmlDocument, ByVal row As InternalDS.PropsRow) As XmlNode

    Public Enum ImageGenerationLevel
        None = 0
        All = 1
    End Enum

End Class

Public Class DocumentGenerator
    Inherits BaseGenerator

    Private Log As ILog = LogManager.GetLogger(GetType(DocumentGenerator))

    Sub New(ByVal ADocumentID As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, _
            ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AActionID As Guid, _
            ByVal AuthorID As Guid, Optional ByVal isForTestNumbering As Boolean = False)

        MyBase.New(ADocumentID, AManProcID, AManagerID, ADeptorID, AProcedureID, isForTestNumbering)

        Me.ActionID = AActionID
        Me.AuthorID = AuthorID

    End Sub

    ''' <summary>
    ''' Chains to the first constructor before setting UseDealOnPage, so the base class is fully set
    ''' up before the flag is assigned.
    ''' </summary>
    Sub New(ByVal ADocumentID As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, _
            ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AActionID As Guid, _
            ByVal AuthorID As Guid, ByVal isForTestNumbering As Boolean, ByVal useDealOnPage As Boolean)
        Me.New(ADocumentID, AManProcID, AManagerID, AProcedureID, ADeptorID, AActionID, AuthorID, isForTestNumbering)
        Me.UseDealOnPage = useDealOnPage
    End Sub

    ''' <summary> The date the document is made as of; Nothing means today. </summary>
    Public Property DocumentOnDate As Date?

    ''' <summary> Deal data is shown on the page (the assembly sections). </summary>
    Public Property UseDealOnPage As Boolean

    ''' <summary>
    ''' Does nothing unless DocAddReports is set. Otherwise it loads the action status rows for
    ''' ManProcID and adds one parameter named "preconstructed.action_report.&lt;id as Long&gt;" per
    ''' row. Rows whose document_body is null or only whitespace are skipped.
    ''' </summary>
    Protected Overrides Sub CreateParamXmlParameters(ByVal xmldom As System.Xml.XmlDocument, ByVal nodeParameters As System.Xml.XmlElement)
        If DocAddReports Then
            Dim ActionStatus As ActionStatusDS = ActionStatusBO.GetByProcedure(Me.ManProcID)
            For Each actionRow As ActionStatusDS.ActionStatusRow In ActionStatus.ActionStatus
                If Not actionRow.Isdocument_bodyNull() AndAlso _
                   actionRow.document_body.Trim() <> String.Empty Then
                    Dim actionLong As Long = GALRIRIX.GARTARO.Common.Util.ConvertGuidToLong(actionRow.action_id)
                    ' In the old style the body goes into a CDATA parameter node, with each CRLF
                    ' turned into "<br/>".
                    If Not IsNewDocumentStyle Then
                        nodeParameters.AppendChild( _
                                            XmlUtils.NewParamNodeCDATA(xmldom, "preconstructed.action_report." & actionLong, _
                                                                      actionRow.document_body.Replace(vbCrLf, "<br/>")))
                    Else
                        Dim replacementString As String = "preconstructed.action_report." & actionLong
                        ' The element name swaps each dot for "_dot_", so
                        ' "preconstructed.action_report.42" becomes
                        ' "preconstructed_dot_action_report_dot_42". The dotted form is kept in
                        ' the "name" attribute.
                        Dim replacementNode As XmlNode = xmldom.CreateElement(replacementString.Replace(".", "_dot_"))
                        replacementNode.Attributes.Append(xmldom.CreateAttribute("name"))
                        replacementNode.Attributes("name").InnerText = replacementString
                        Dim fontnode As XmlNode = xmldom.CreateElement("font")
                        ' Setting InnerXml throws if the font-tagged body is not well-formed XML.
                        ' The catch puts a fixed error text in its place and logs the action id
                        ' and raw body, so one bad report does not stop the loop.
                        Try
                            Dim fontValue As String = XmlUtils.MakeXmlFontTags(actionRow.document_body).Replace(vbCrLf, "<br/>")
                            fontnode.InnerXml = fontValue
                        Catch ex As Exception
                            fontnode.InnerXml = "ПРИ ПОДСТАНОВКЕ ОТЧЕТА О МЕРОПРИЯТИИ ПРОИЗОШЛА ОШИБКА!"
                            Log.Error("Error while retreiving action report", ex)
                            Log.ErrorFormat("Problem action report is {0} ""{1}""", actionRow.action_id, actionRow.document_body)
                        End Try
                        replacementNode.AppendChild(fontnode)
                        nodeParameters.AppendChild(replacementNode)
                    End If
                End If
                ' Raised once per action row, whether or not a parameter was added for it.
                RaiseStepEvent()
            Next
        End If
    End Sub

    Protected Overrides Sub OnGenerationFinished()
        ' Saves only when all five ids are non-empty. The manproc id is looked up again from the
        ' manager, procedure and deptor rather than taken from ManProcID.
        If Me.ManagerID <> Guid.Empty AndAlso Me.ProcedureID <> Guid.Empty AndAlso Me.DeptorID <> Guid.Empty AndAlso Me.ActionID <> Guid.Empty AndAlso _
                Me.DocumentID <> Guid.Empty Then

            Dim manproc_id As Guid = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetManProcID(Me.ManagerID, Me.ProcedureID, Me.DeptorID, Nothing)

            Dim saveDS As DocumentParamValuesDS = DocumentParamValuesBO.GetByDocument(manproc_id, Me.ActionID, Me.DocumentID)
            ' Any existing stored rows for this manproc, action and document mean the whole set is
            ' later saved with Update instead of Create.
            Dim subjectToUpdate As Boolean = (saveDS.DocumentParamValues.Count > 0)

            Dim saveRow As DocumentParamValuesDS.DocumentParamValuesRow = Nothing
            For Each param As InternalDS.PropsRow In Me.Params
                saveRow = Nothing
                If subjectToUpdate Then
                    ' Linear search on all four keys; the first matching row is reused, so each
                    ' param_id gets at most one row here.
                    For Each tempSaveRow As DocumentParamValuesDS.DocumentParamValuesRow In saveDS.DocumentParamValues
                        If tempSaveRow.manproc_id = manproc_id AndAlso _
                           tempSaveRow.action_id = Me.ActionID AndAlso _
                           tempSaveRow.document_id = Me.DocumentID AndAlso _
                           tempSaveRow.param_id = param.param_id Then
                            saveRow = tempSaveRow
                            Exit For
                        End If
                    Next
                End If
                Dim isNewRow As Boolean = (saveRow Is Nothing)
                If isNewRow Then
                    saveRow = saveDS.DocumentParamValues.NewDocumentParamValuesRow()
                    saveRow.manproc_id = manproc_id
                    saveRow.action_id = Me.ActionID
                    saveRow.document_id = Me.DocumentID
                    saveRow.param_id = param.param_id
                End If
                ' New and existing rows alike get the current TimeProvider time and the
                ' parameter's current value.
                saveRow.generation_date = TimeProvider.Now
                saveRow.param_value = param.value
                If isNewRow Then
                    saveDS.DocumentParamValues.AddDocumentParamValuesRow(saveRow)
                End If
            Next

            ' With no Params and no stored rows nothing is written. Otherwise Update is used when
            ' rows already existed, and it also carries any newly added rows.
            If saveDS.DocumentParamValues.Count > 0 Then
                If subjectToUpdate Then
                    DocumentParamValuesBO.Update(saveDS)
                Else
                    DocumentParamValuesBO.Create(saveDS)
                End If
            End If
        End If

    End Sub

End Class
