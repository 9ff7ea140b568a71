// Stand-in for Word's enumerations (Microsoft.Office.Interop.Word; also built as the older
// namespace "Word"): the values the callers name, with Word's numbers.
#if OLD_NAMESPACE
namespace Word
#else
namespace Microsoft.Office.Interop.Word
#endif
{
	public enum WdViewType { wdNormalView = 1, wdOutlineView = 2, wdPrintView = 3, wdWebView = 6 }
	public enum WdSaveFormat { wdFormatDocument = 0, wdFormatTemplate = 1, wdFormatText = 2, wdFormatRTF = 6, wdFormatHTML = 8, wdFormatWebArchive = 9, wdFormatFilteredHTML = 10, wdFormatPDF = 17 }
	public enum WdOpenFormat { wdOpenFormatAuto = 0, wdOpenFormatDocument = 1, wdOpenFormatRTF = 3, wdOpenFormatText = 4, wdOpenFormatWebPages = 7 }
	public enum WdFindWrap { wdFindStop = 0, wdFindContinue = 1, wdFindAsk = 2 }
	public enum WdReplace { wdReplaceNone = 0, wdReplaceOne = 1, wdReplaceAll = 2 }
	public enum WdFieldType { wdFieldEmpty = -1, wdFieldMergeField = 59 }
	public enum WdBorderType { wdBorderTop = -1, wdBorderLeft = -2, wdBorderBottom = -3, wdBorderRight = -4 }
	public enum WdLineStyle { wdLineStyleNone = 0, wdLineStyleSingle = 1, wdLineStyleInset = 22 }
	public enum WdColor { wdColorAutomatic = -16777216, wdColorRed = 255, wdColorGreen = 32768, wdColorYellow = 65535 }
	public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }
	public enum WdBookmarkSortBy { wdSortByName = 0, wdSortByLocation = 1 }
	public enum WdUnits { wdCharacter = 1, wdWord = 2, wdLine = 5, wdStory = 6, wdRow = 10 }
	public enum WdMovementType { wdMove = 0, wdExtend = 1 }
	public enum WdBreakType { wdPageBreak = 7, wdLineBreak = 6 }
	public enum WdStatistic { wdStatisticWords = 0, wdStatisticLines = 1, wdStatisticPages = 2, wdStatisticCharacters = 3, wdStatisticParagraphs = 4 }
	public enum WdGoToItem { wdGoToPage = 1, wdGoToTable = 2, wdGoToLine = 3 }
	public enum WdGoToDirection { wdGoToLast = -1, wdGoToFirst = 1, wdGoToNext = 2 }
	public enum WdAlertLevel { wdAlertsNone = 0, wdAlertsMessageBox = -2, wdAlertsAll = -1 }
	public enum WdDocumentViewDirection { wdDocumentViewRtl = 0, wdDocumentViewLtr = 1 }
}
