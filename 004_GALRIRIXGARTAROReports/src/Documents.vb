' Registers the element types that report templates can use, names the report documents and files,
' and generates the building registry as a Word document. Registration happens in the private
' constructor, which runs once when the shared TheInstance field is first initialized, so callers
' touch TheInstance (for example through the empty Init) before producing documents.
' GenerateRegistryBuilding passes a context through DocumentFactory and GenerationController into
' a .doc file, then post-processes and opens that file.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.FM
Imports System.IO

Public NotInheritable Class Documents
    ''' <summary>
    ''' These identifiers are passed to DocumentFactory.Produce to select a document kind;
    ''' RegistryBuildings is the one used below.
    ''' </summary>
    Public Const GridReport As String = "common::grid_report"
    Public Const GridReportWord As String = "common::grid_report_word"
    Public Const HtmlReportDoc As String = "common::html_report_doc"

    Public Const BalanceDoc As String = "common::balance"
    Public Const RegistryCurrent As String = "common::registry_current"
    Public Const ExpenseInventory As String = "common::expense_inventory"
    Public Const RegistryBuildings As String = "common::registry_buildings"

    Public Const RegistryBuildingsFileNameNoExt As String = "Реестр требований о передаче жилых помещений"
    Public Const RegistryBuildingsFileName As String = RegistryBuildingsFileNameNoExt + ".doc"

    ''' <summary>
    ''' {0} receives the normalized creditor name, and the variant with an extension appends ".doc"
    ''' to this format.
    ''' </summary>
    Public Const RegistryBuildingsExctractFileNameNoExtFmt As String = "Выписка из реестра требований о передаче жилых помещений для кредитора {0}"
    Public Const RegistryBuildingsExctractFileNameFmt As String = RegistryBuildingsExctractFileNameNoExtFmt + ".doc"

    Public Shared ReadOnly TheInstance As New Documents

    Public Sub Init()

    End Sub

    ''' <summary>
    ''' Maps each tag name to the element class that handles it; registering in the constructor ties
    ''' registration to the single shared instance.
    ''' </summary>
    Private Sub New()
        ElementFactory.TheInstance.Register("ДОКУМЕНТ", GetType(EDocumentInfo))
        ElementFactory.TheInstance.Register("УПРАВЛЯЮЩИЙ", GetType(EManager))
        ElementFactory.TheInstance.Register("ПРЕДПРИЯТИЕ", GetType(EDeptor))
        ElementFactory.TheInstance.Register("ГРАЖДАНИН", GetType(EPhysical))
        ElementFactory.TheInstance.Register("ПРОЦЕДУРА", GetType(EProcedure))
        ElementFactory.TheInstance.Register("СОБРАНИЕ", GetType(EAssembly))
        ElementFactory.TheInstance.Register("ИФНС", GetType(ETax))
        ElementFactory.TheInstance.Register("СУД", GetType(ECourt))
        ElementFactory.TheInstance.Register("БАНК", GetType(EBank))
        ElementFactory.TheInstance.Register("ГАЗЕТА", GetType(ENewsPaper))
        ElementFactory.TheInstance.Register("ОРГАНИЗАЦИЯ", GetType(EOrganization))
        ElementFactory.TheInstance.Register("КРЕДИТОР", GetType(ECreditor))
        ElementFactory.TheInstance.Register("ФИСКАЛЬНЫЙ_ОРГАН", GetType(EOther))
        ElementFactory.TheInstance.Register("УПОЛНОМОЧЕННЫЙ_ОРГАН", GetType(ECommissioner))
        ElementFactory.TheInstance.Register("СРО", GetType(ESelfControl))
        ElementFactory.TheInstance.Register("ДЕБИТОР", GetType(EDebitor))
        ElementFactory.TheInstance.Register("ДОХОДЫ_РАСХОДЫ", GetType(EAccountTransaction))
        ElementFactory.TheInstance.Register("grid", GetType(Global.GALRIRIX.Common.Reports.EGrid))
        ElementFactory.TheInstance.Register("html", GetType(ERawHtml))
    End Sub


    ''' <summary>
    ''' Cleans the creditor name with NormalizeFileName, trims trailing characters listed in
    ''' InvalidLastFileNameChars, and substitutes it into the chosen format, so withextenstion=True
    ''' ends the name with ".doc".
    ''' </summary>
    Public Shared Function GetBuildingRegistryExtractFileName(ByVal creditorname As String, _
        Optional withextenstion As Boolean = True) As String
        Return String.Format _
        ( _
            IIf(withextenstion, RegistryBuildingsExctractFileNameFmt, _
                RegistryBuildingsExctractFileNameNoExtFmt), _
            Global.GALRIRIX.GARTARO.Common.Util.NormalizeFileName(creditorname).Trim(CommonFM.InvalidLastFileNameChars) _
        )
    End Function

    Public Sub GenerateRegistryBuilding(ByVal context As RegistryBuildingsContext, Optional ByVal dstFileName As String = Nothing)
        Dim doc As IDocument = DocumentFactory.TheInstance.Produce(RegistryBuildings, context)
        doc.AddElement(New ERegistryBuildings)

        ' Without a destination, the file goes to the temp folder under a random prefix plus "_",
        ' so repeated runs do not overwrite each other.
        Dim registry_file As String = IIf _
        ( _
            dstFileName Is Nothing, _
            Path.Combine(Settings.Instance.TempFolder, Path.GetRandomFileName() + "_" + RegistryBuildingsFileName), _
            dstFileName _
        )
        Dim gc As New GenerationController(doc, False, registry_file, False)
        gc.Generate()

        ' These calls come only after Generate has written the file, since both work on that path.
        ComBO.DeleteFooterFromRegistryBuilding(registry_file)
        ComBO.OpenWordDocument(registry_file)
    End Sub
End Class
