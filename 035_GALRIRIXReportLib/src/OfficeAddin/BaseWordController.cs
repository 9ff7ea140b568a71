/*
 * Base for Word add-in controllers that run toolbar commands and place report fields in the active
 * document. Button clicks and combo box changes pass the button tag or combo text to the
 * subclass's DoCommand. Tags starting with "Group." also make the buttons of one group behave so
 * that only the clicked one stays pressed, using the groups built by InitCheckedGroups. Merge
 * fields and bookmarks are inserted at the selection. ValidateFields colours each field's border
 * by how CheckField classifies its name, and the marks are cleared before save.
 */
namespace GALRIRIX.ReportLib.OfficeAddin {
	using System;
	using System.Collections;
	using System.Windows.Forms;

	using Microsoft.Office.Interop;
	using Microsoft.Office.Core;
	using Word = Microsoft.Office.Interop.Word;
	using Office = Microsoft.Office.Core;
	using log4net;
	
	public abstract class BaseWordController {
		/// <summary>
		/// One static logger shared by all controllers; the handlers log exceptions here instead of
		/// letting them leave the event.
		/// </summary>
		public static ILog _log=LogManager.GetLogger("BWC");
		
		public const string GroupPrefix="Group.";
		public enum ValidTypeEnum {ValidField, NotValidField, UserField};
		public const string CustomParamPrefix="ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";
		
		protected Microsoft.Office.Interop.Word.Application _word;
		public Office._CommandBarButtonEvents_ClickEventHandler Click;
		public Office._CommandBarComboBoxEvents_ChangeEventHandler Change;
		
		public Hashtable Buttons;
		/// <summary>
		/// Maps a group key, the second dot-separated part of a tag, to the buttons in that group.
		/// </summary>
		private Hashtable checkedGroups=new Hashtable();
		public System.Collections.ArrayList ToolBarActions;
		/// <summary>
		/// Names that count as valid fields; queried on every CheckField call.
		/// </summary>
		protected abstract ArrayList ValidFields();
		public abstract void Loading();
		public abstract void DoCommand(string command);

		protected void BtnClick(Microsoft.Office.Core.CommandBarButton Ctrl, ref bool CancelDefault){
			try{
				if((Ctrl as Office._CommandBarButton).Tag.StartsWith(GroupPrefix)) UpdateChecked((Ctrl as Office._CommandBarButton).Tag);
				DoCommand((Ctrl as Office._CommandBarButton).Tag);
			} catch(Exception exp){_log.Error(exp.Message, exp);}
		}

		protected void btnComboBoxChange(Microsoft.Office.Core.CommandBarComboBox Ctrl){
			try{ 
				DoCommand((Ctrl as Office._CommandBarComboBox).Text);
			} catch(Exception exp){_log.Error(exp.Message, exp);}

		}
		
		public void InsertMergeField(string name) { InsertMergeField(name, name); }
		public void InsertMergeField(string title, string command){
			try{
				object fileType=Word.WdFieldType.wdFieldMergeField;
				object text=command;
				object preserveFormatting=true;
				Word.Field fld= _word.Selection.Fields.Add(_word.Selection.Range, ref fileType, ref text, ref preserveFormatting);
				if(fld!=null) { 
					// The field result shows the title in guillemets, e.g. «Name», while the
					// command becomes the field code.
					fld.Result.Text = "«" + title + "»";
					fld.ShowCodes = false;
				}
			} catch(Exception exp){_log.Error(exp.Message, exp);}
		}


		public void InsertUniqueBookMarkField(string name, string title){ 
			try{
				object BookMarkName=name;
				// An existing bookmark of exactly this name has its text emptied first; the new
				// bookmark's name still comes from GetUniqueBookMarkName.
				if(_word.ActiveDocument.Bookmarks.Exists(name)) 
					_word.ActiveDocument.Bookmarks.Item(ref BookMarkName).Range.Text="";
				object region = (Object) _word.Selection.Range;
				Word.Bookmark bMark = _word.Selection.Bookmarks.Add(GetUniqueBookMarkName(name), ref region);
				_word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
				_word.Selection.Bookmarks.ShowHidden = false;
				_word.Selection.Range.Text = title;
				// The bookmark is reset to span the inserted title from the selection start, e.g.
				// five characters for a five-letter title.
				bMark.Start = _word.Selection.Range.Start;
				bMark.End = _word.Selection.Range.Start + title.Length;
			} catch(Exception exp){_log.Error(exp.Message, exp);}
		}

		public void InsertBookMarkField(string name, string title){ 
			try{
				object region = (Object) _word.Selection.Range;
				Word.Bookmark bMark = _word.Selection.Bookmarks.Add(GetUniqueBookMarkName(name), ref region);
				_word.Selection.Bookmarks.DefaultSorting = Word.WdBookmarkSortBy.wdSortByName;
				_word.Selection.Bookmarks.ShowHidden = false;
				_word.Selection.Range.Text = title;
				bMark.Start = _word.Selection.Range.Start;
				bMark.End = _word.Selection.Range.Start + title.Length;
			} catch(Exception exp){_log.Error(exp.Message, exp);}
		}

		public void MarkValid(Word.Font font, ValidTypeEnum validType){
			font.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleInset;
			switch (validType){ 
				case ValidTypeEnum.ValidField: font.Borders.OutsideColor = Word.WdColor.wdColorGreen; break;
				case ValidTypeEnum.NotValidField: font.Borders.OutsideColor = Word.WdColor.wdColorRed; break;
				case ValidTypeEnum.UserField: font.Borders.OutsideColor = Word.WdColor.wdColorYellow; break;
			}
		}

		public void ClearValid(Word.Font font){	font.Borders.OutsideLineStyle = Word.WdLineStyle.wdLineStyleNone; }

		/// <summary>
		/// Checks run in order: a listed name is valid, then any name under
		/// "{AppPrefix}.ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР." is valid, then any other name starting with
		/// AppPrefix is not valid, and the rest are user fields. With AppPrefix "APP", an unlisted
		/// "APP.X" is NotValidField and "OTHER" is UserField; an exception also yields UserField.
		/// </summary>
		public ValidTypeEnum CheckField(string value){
			try{
				if(ValidFields().Contains(value)) return ValidTypeEnum.ValidField;
				if(value.StartsWith(string.Format("{0}.{1}.", PluginConfig.TheInstance.AppPrefix, CustomParamPrefix))) 
					return ValidTypeEnum.ValidField;
				if(value.StartsWith(PluginConfig.TheInstance.AppPrefix)) return ValidTypeEnum.NotValidField;
			} catch(Exception exp){_log.Error(exp.Message, exp);}
			return ValidTypeEnum.UserField;
		}
		
		public void ValidateFields(){ 
			// The marks made here are taken off again before the document is saved.
			_word.DocumentBeforeSave -= Application_DocumentBeforeSave;
			_word.DocumentBeforeSave += Application_DocumentBeforeSave;
			foreach(Word.Field fld in _word.ActiveDocument.Fields){
				MarkValid(fld.Result.Font, CheckField(MSWordEditor.GetFieldName(fld)));
			}
		}
		
		public void ClearMarkFields(Word.Document Doc){
			foreach(Word.Field fld in Doc.Fields){
				ClearValid(fld.Result.Font);
			}
		}

		/// <summary>
		/// Validity borders are removed before save (ValidateFields attaches the handler) so the
		/// colour marking never ends up in the saved document; the close handler is attached by
		/// nothing, as the Word referenced here raises no DocumentBeforeClose, and a changed
		/// document that is kept on close is saved first.
		/// </summary>
		private void Application_DocumentBeforeClose(Microsoft.Office.Interop.Word.Document Doc, ref bool Cancel){
			ClearMarkFields (Doc);
		}
		private void Application_DocumentBeforeSave(Word.Document Doc, ref bool SaveAsUI, ref bool Cancel){
			ClearMarkFields (Doc);
		}

		/// <summary>
		/// Counts every bookmark whose name starts with the given name: with none the name is
		/// returned unchanged, while existing "FIO" and "FIO1" give "FIO2". Longer names sharing
		/// the start, such as "FIOX", are counted too.
		/// </summary>
		private string GetUniqueBookMarkName(string name){
			int count=0;
			foreach(Word.Bookmark bm in _word.ActiveDocument.Bookmarks)
				if(bm.Name.StartsWith(name)) 
					count+=1;
			if(count==0) return name;
			return name+count.ToString();

		}
		
		/// <summary>
		/// Инициализирует переменные для активных кнопок в режимах с группами
		/// Вызывается после this.Buttons.Add(buton);
		/// </summary>
		public void InitCheckedGroups(){ 
			// Buttons values must be CommandBarButton; a tag "Group.Mode.Edit" files the button
			// under key "Mode".
			foreach(Office.CommandBarButton btn in Buttons.Values){ 
				if(btn.Tag.StartsWith(GroupPrefix)){
					string[] items = btn.Tag.Split('.');
					if(!checkedGroups.ContainsKey(items[1])) checkedGroups.Add(items[1], new ArrayList());
					(checkedGroups[items[1]] as ArrayList).Add(btn);
				}
			}
		}
		
		public void UpdateChecked(string command){ 
			string[] items = command.Split('.');
			if(checkedGroups.ContainsKey(items[1])){ 
				// Only the button whose tag equals the command is pressed; the rest of its group
				// are released.
				foreach(Office.CommandBarButton btn in (checkedGroups[items[1]] as ArrayList))
					btn.State=btn.Tag==command?Office.MsoButtonState.msoButtonDown:Office.MsoButtonState.msoButtonUp;
			}
		}
	}
}
