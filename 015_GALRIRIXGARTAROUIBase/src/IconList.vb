' Maps symbolic names to image resource file names used across the UI, and loads those images on
' request. Callers pass one of the constants, or any other name, to GetImage. GetImage hands the
' IconList type and the name to ImageHelper.LoadImageFromResurce and returns a
' System.Drawing.Image. GetBitmapImage builds on GetImage: it re-encodes that image as PNG into a
' memory stream and wraps it in a WPF BitmapImage, so the same resource serves both Windows Forms
' and WPF code. No state is kept between calls, and each call loads the image anew.
Option Strict Off
Imports System.Drawing
Imports GALRIRIX.Common.UI.Helpers

''' <summary>
''' The class acts only as a holder of constants and shared functions. GetImage creates an instance
''' only to get its Type.
''' </summary>
Public Class IconList
    #Region "Icons. Constant"

    ''' <summary>
    ''' These values are Public Const, so assemblies that use them compile the string in. Renaming a
    ''' resource file means changing the value here and rebuilding those callers.
    ''' </summary>
    Public Const SaveTo As String = "SaveTo.png"

    Public Const Sort As String = "sort.gif"
    Public Const NewObject As String = "new.gif"
    Public Const EditObject As String = "edit.gif"
    Public Const DelObject As String = "del.gif"
    Public Const Refresh As String = "refresh.gif"
    Public Const Grouping As String = "grouping.png"

    Public Const Excel As String = "excel-list.png"
    Public Const Word As String = "Doc-Word.png"
    ''' <summary>
    ''' Word and DocWord carry the same file name, so either constant loads the same image.
    ''' </summary>
    Public Const DocWord As String = "Doc-Word.png"
    Public Const DocWordGrey As String = "Doc-Word-Grey.png"
    Public Const DocExcel As String = "Doc-Excel.png"
    Public Const ExcelImport As String = "excel-import.png"

    Public Const Link_Break As String = "Link-Break.png"
    Public Const FileFind As String = "file-D.gif"
    Public Const FileDelete As String = "file-F.gif"
    Public Const UpdateStatus As String = "updatestatus.png"
    Public Const Filters As String = "filter.gif"
    Public Const Print As String = "print.png"
    Public Const Registry As String = "regestry.gif"

    Public Const CreditorList As String = "creditor-list.png"
    Public Const ClaimList As String = "claim-list.png"

    Public Const CreditorAssembly As String = "creditorassembly.gif"

    Public Const BuilderAssembly As String = "builderassembly.png"
    Public Const BuilderCategory As String = "builder.png" ' the folder with builders
    Public Const BuildersList As String = "builders_list.png"
    Public Const СreditorСard As String = "creditor_card.png" ' карточка кредитора

    Public Const CopyRepresentatives As String = "copy_representatives.png"
    Public Const CopyConstructionParticipants As String = "copy_construction_participants.png"
    Public Const CopyOperation As String = "copy_operation.png"

    Public Const GroupCollapse As String = "group_collapse.png"
    Public Const GroupExpand As String = "group_expand.png"
    Public Const Checked As String = "checkbox_checked.png"
    Public Const UnChecked As String = "checkbox_unchecked.png"
    Public Const Calendar As String = "calendar.png"
    Public Const SortingAsc As String = "SortingAsc.png"
    Public Const SortingDesc As String = "SortingDesc.png"
    Public Const NewItem As String = "new_item.png"


    Public Const ProcedureMove As String = "Move.png" ' таскать для перемещения словами
    ''' <summary>
    ''' Names ending in Hover sit next to a base constant and name a second image for the same
    ''' control, as with ProcedureMove and ProcedureMoveHover.
    ''' </summary>
    Public Const ProcedureMoveHover As String = "MoveHover.png"
    Public Const ProcedureClose As String = "active-inactive.gif"
    Public Const ProcedureShowClosed As String = "showarchive.gif"

    Public Const ActionDoneChange As String = "active.gif"

    Public Const PrintEnvelope As String = "letter.gif"

    Public Const FAData As String = "finanaliz_fill.gif"


    Public Const MailIn As String = "income.gif"
    Public Const MailOut As String = "outcome.gif"
    Public Const MailRegistry As String = "outcome+.gif"
    Public Const MailAgreement As String = "docs.gif"
    Public Const MailOrder As String = "order.gif"
    Public Const MailOther As String = "other.gif"
    Public Const Split As String = "split.gif"

    Public Const Massa As String = "km.gif"
    Public Const DebtorDebt As String = "dept.gif"
    Public Const DebtorProperty As String = "third.gif"

    Public Const Accounts As String = "open.gif"
    Public Const CopyTo As String = "CopyTo.png"
    Public Const User As String = "user.png"
    Public Const Down As String = "down.gif"
    Public Const Up As String = "up.gif"
    Public Const Change As String = "exchange_user.png"

    Public Const Bind_to_deptor As String = "bind_to_deptor.png"
    Public Const Briefcase As String = "briefcase.png"

    Public Const Calculator As String = "ico_calc.png"
    Public Const CalculatorHover As String = "ico_calc_hover.png"


    ''' <summary>
    ''' The _active names pair with their plain counterparts the same way: Pin_doc with
    ''' Pin_doc_active, and Pin_auto with Pin_auto_active.
    ''' </summary>
    Public Const Pin_doc As String = "pin_doc.png"
    Public Const Pin_doc_active As String = "pin_doc_active.png"
    Public Const Pin_auto As String = "pin_auto.png"
    Public Const Pin_auto_active As String = "pin_auto_active.png"

    Public Const Zakon As String = "zakon.png"
    Public Const ZakonHover As String = "zakon_hover.png"

    Public Const Folder_open As String = "folder_open.gif"

    Public Const Current_procedure As String = "current_procedure.png"

    Public Const NewAction As String = "new_action.png"
    Public Const NewProcedure As String = "new_procedure.png"
    Public Const NewClaim As String = "new_claim.png"
    Public Const PropertyProcedure As String = "property_procedure.png"
    Public Const PropertyAction As String = "property_action.png"
    Public Const ChangeTask As String = "changetask.png"

	Public Const ControlSearch As String = "control_search.png" ' 28.08.2013

	Public Const ButtonSearchHover As String = "button_search_in_lookup_hover.png"
	Public Const ButtonSearchOn As String = "button_search_in_lookup_on.png"

	Public Const Clone As String = "clone.png"
	Public Const CloneTemplate As String = "clone_template.png"
	Public Const ClaimDistribute As String = "claim-distribute.png"

#End Region

	''' <summary>
	''' Returns the image whose resource name is imageName. What happens for an unknown name is
	''' decided by ImageHelper.LoadImageFromResurce, not here.
	''' </summary>
	Public Shared Function GetImage(ByVal imageName As String) As Image
		' The instance is used only for GetType(), which gives the same Type as GetType(IconList);
		' the helper receives that Type together with the name.
		Dim objIcons As New IconList
		Dim objIconsType As Type = objIcons.GetType()

		Return ImageHelper.LoadImageFromResurce(objIconsType, imageName)

	End Function

	''' <summary>
	''' Returns a WPF BitmapImage for imageName by converting the System.Drawing image that GetImage
	''' loads. GIF and PNG resources both come out PNG-encoded.
	''' </summary>
	Public Shared Function GetBitmapImage(ByVal imageName As String) As System.Windows.Media.Imaging.BitmapImage

        Dim ret As New System.Windows.Media.Imaging.BitmapImage()
        ' BitmapImage accepts its source only between BeginInit and EndInit, so StreamSource must
        ' be set after this call and before EndInit.
        ret.BeginInit()

        Dim imageStream As New System.IO.MemoryStream()
        Dim sourceImage As Image = GetImage(imageName)
        ' Saving as PNG gives WPF a stream in a format it decodes, whatever format the resource
        ' was loaded from.
        sourceImage.Save(imageStream, System.Drawing.Imaging.ImageFormat.Png)
        ' Save leaves the position at the end of the written data. Rewinding to 0 lets EndInit
        ' read the image from its start; otherwise it would find nothing to decode.
        imageStream.Seek(0, IO.SeekOrigin.Begin)

        ret.StreamSource = imageStream
        ' EndInit decodes from imageStream, which is why the stream must be filled and rewound
        ' before this call.
        ret.EndInit()
        Return ret
    End Function


#Region "Tasks Panel - 04.03.2010"

    ''' <summary>
    ''' Images for the tasks panel; each value is a p_-prefixed PNG.
    ''' </summary>
    Public Const P_procedure As String = "p_procedure.png"
    Public Const P_finanaliz As String = "p_finanaliz.png"
    Public Const P_docflow As String = "p_docflow.png"
    Public Const P_accounting As String = "p_accounting.png"
    ''' <summary>
    ''' P_assembly has no file of its own. It takes the value of P_accounting, so both load
    ''' p_accounting.png.
    ''' </summary>
    Public Const P_assembly As String = P_accounting

    Public Const P_massa As String = "p_massa.png"
    Public Const P_contact As String = "p_contact.png"
    Public Const P_creditor As String = "p_creditor.png"
    Public Const P_registry As String = "p_registry.png"
    Public Const P_action As String = "p_action.png"
	Public Const P_analytics As String = "p_analytics.png" ' 05.08.2013

#End Region


#Region "Control Form - 07.06.2011"

	''' <summary>
	''' Images for a control form, mostly in base and Hover pairs.
	''' </summary>
	Public Const InfoHover As String = "InfoHover2.png"
	Public Const Info As String = "Info2.png"
	Public Const DeleteHover As String = "DeleteHover.png"
	Public Const Edit As String = "edit.png"
	Public Const EditHover As String = "editHover.png"
	Public Const Done As String = "Done.png"
	Public Const DoneHover As String = "DoneHover.png"
	Public Const DeleteRed As String = "DeleteRed.png"
	Public Const DeleteRedHover As String = "DeleteRedHover.png"
	Public Const OpenDoc As String = "OpenDoc.png"
	Public Const OpenDocHover As String = "OpenDocHover.png"

	''' <summary>
	''' TAddElement2 is declared here, while TAddElement is declared with the panel images further
	''' down; they name different files.
	''' </summary>
	Public Const TAddElement2 As String = "TAddElement2.png"

	Public Const A_path As String = "a_path.png"
	Public Const A_db As String = "a_db.png"
	Public Const A_reg1 As String = "a_reg1.png"
	Public Const A_reg2 As String = "a_reg2.png"

#End Region

    Public Const User_man As String = "user_man.png"
    Public Const User_woman As String = "user_woman.png"

    Public Const Archive As String = "archive.png"
    Public Const Deleted As String = "deleted.png"
    Public Const Stoped As String = "stoped.png"
    Public Const Check As String = "check.png"
    Public Const Moved As String = "moved.png"

    ' panel
    Public Const TAddButton As String = "TAddButton.png"
    ''' <summary>
    ''' TAddButton comes in four states: the base image plus Hover, Inactive and On.
    ''' </summary>
    Public Const TAddButtonHover As String = "TAddButtonHover.png"
    Public Const TAddButtonInactive As String = "TAddButtonInactive.png"
    Public Const TAddButtonOn As String = "TAddButtonOn.png"
	Public Const TDownArrowSmall As String = "TDownArrowSmall.png"
	Public Const TClip As String = "TClip.png"
	Public Const TConnect As String = "TConnect.png"
	Public Const TDelete As String = "TDelete.png"
    Public Const TPrint As String = "TPrint.png"
    Public Const TEditTable As String = "TEditTable.png"
    Public Const TExportExcel As String = "TExportExcel.png"
    Public Const TExportWord As String = "TExportWord.png"
    Public Const TPrintEnvelope As String = "TPrintEnvelope.png"

    Public Const TOpenInfo As String = "TOpenInfo.png"
    Public Const TCopy As String = "TCopy.png"
    Public Const TBalance As String = "TBalance.png"
    Public Const TAddElement As String = "TAddElement.png"
    Public Const TDeleteGroup As String = "TDeleteGroup.png"
    Public Const TBudget As String = "TBudget.png"
    Public Const TMailOutRegistry As String = "TMailOutRegistry.png"
    Public Const TDelete2 As String = "TDelete2.png"

    ' button
    Public Const FormButton As String = "FormButton.png"
    ''' <summary>
    ''' Form buttons have normal, Hover and On images, in a plain set and a red set.
    ''' </summary>
    Public Const FormButtonHover As String = "FormButtonHover.png"
    Public Const FormButtonOn As String = "FormButtonOn.png"
    Public Const FormRedButton As String = "FormRedButton.png"
    Public Const FormRedButtonHover As String = "FormRedButtonHover.png"
    Public Const FormRedButtonOn As String = "FormRedButtonOn.png"

    'Sequence executing operations object 
    Public Const Success As String = "Success.png"
    Public Const Processing As String = "Processing.png"
	Public Const NotFound As String = "NotFound.png"
	''' <summary>
	''' LoadBar and LoadBarMini are GIF files; GetBitmapImage passes them on PNG-encoded like every
	''' other name.
	''' </summary>
	Public Const LoadBar As String = "LoadBar.gif"	' 14.03.2013
	Public Const LoadBarMini As String = "LoadBarMini.gif"

	' 05.08.2013 
	Public Const Analytics As String = "analytics.png"


	Public Const RealExpense As String = "RealExpense.png"
End Class
