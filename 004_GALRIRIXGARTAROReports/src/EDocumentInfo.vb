' Fills the mandatory document details: number and date come from parameters, while the logo and
' header table are loaded from the manager's header record before the usual per-attribute
' parameter lookup runs.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

''' <summary>
''' Основные реквизиты
''' </summary>
<OfficeAddin.Action("Документ", "Документ")> _
Public Class EDocumentInfo
    Inherits GARTAROElement


    <OfficeAddin.Action("Исходящий номер")> <GARTAROAttribute(548, "Номер", "____")> _
    Public number As Attribute


    <GARTAROAttribute(161, "Дата", "«__» _____ 20__ г.")> <OfficeAddin.Action("Дата создания")> _
    Public docDate As Attribute

    <GARTAROAttribute(0, "Логотип", "")> <OfficeAddin.Action("Логотип")> _
    Public newlogo As Attribute

    <OfficeAddin.Action("Шапка документа")> <GARTAROAttribute(551, "Шапка", "")> _
    Public headerDocument As Attribute

    Protected Shared _ParamIdentities As Long() = New Long() {548, 161, 163, 409, 551}


    ''' <summary>
    ''' Context must be a BaseGenerator; unlike GARTAROElement.Eval, this cast throws for any other
    ''' context. At least one header row must exist for the manager.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        ' Reads the header for the generator's ManagerID; only its first row is used.
        Dim hds As HeaderDS = HeaderBO.GetByID(CType(context, BaseGenerator).ManagerID)
        If Not hds.Header(0).Islogo_imageNull Then
            ' Decodes the stored logo bytes. Image.FromStream needs its stream to stay open for
            ' the image's lifetime, so the stream is not disposed here.
            Dim img As Bitmap = CType(System.Drawing.Image.FromStream(New System.IO.MemoryStream(hds.Header(0).logo_image)), Bitmap)
            newLogo.Value = img
        End If

        Dim masgen As BaseGenerator = CType(context, BaseGenerator)
        Dim doc_id As Guid = hds.Header(0).document_id
        ' An empty document_id means the header has no linked document, so headerDocument is left
        ' unset.
        If doc_id <> Guid.Empty Then
            headerDocument.Value = HeaderBO.GetTableByDocumentId(doc_id, masgen.GetDataManager(doc_id))
        End If

        ' Runs last, so CheckHelper still visits every attribute, including the two set above,
        ' after they have been assigned.
        MyBase._Eval(context)

    End Sub
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property
    Public Sub New()
        MyBase.New("Документ", ElementKind.Variable, "Обязательные реквизиты документа")
    End Sub
End Class
