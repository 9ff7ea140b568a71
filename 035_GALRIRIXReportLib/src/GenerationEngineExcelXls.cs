/*
 * Fills an Excel workbook from a report document. Initialize registers one progress step per
 * top-level element plus one. Generate writes the skeleton, opens the blank, indexes its cells and
 * walks the element tree, writing each value into the cell named by the element's dotted path.
 * Child counts are added to the progress total as they are reached. The editor is quit on
 * interruption or any exception, and otherwise shown or quit after an optional save.
 */
using System;

namespace GALRIRIX.ReportLib{
	/// <summary>
	/// Генерация ExcelXls
	/// </summary>
	public class GenerationEngineExcelXls : GenerationEngineBase, IGenerationEngine {
		protected MSExcelEditor _veditor;
		
		public GenerationEngineExcelXls(){
			_veditor = new MSExcelEditor();
			_editor = _veditor;
		}
		
		public void Initialize(IDocument doc, IGenerationController controller){ 
			_document=doc; _controller=controller; 
			_controller.RegisterProcess(_document.GetElements().Count+1);
		}
		
		public void Generate(){ Generate(string.Empty); }
		public void Generate(string dstFileName){ Generate(dstFileName, true); }
		public void Generate(string dstFileName, bool showDocument){
			try{ 
				if(_IsInterrupted())return;

				_document.WriteSkeleton(Document.GetSkeletonFileName("xls", "xls"));
				_veditor.OpenXLS(_document.Blank, _document.Name, dstFileName);
				
				if(_IsInterrupted())return;

				_veditor.IndexCells();
				if(_IsInterrupted())return;
				// This is the extra step registered in Initialize. With two top-level elements,
				// one holding three children, 3 steps are registered and 3 added, against 1+2+3
				// steps taken.
				_controller.DoStep();
				_FillXLS();
				if(_IsInterrupted())return;
				
				// An empty destination name leaves the workbook unsaved.
				if(dstFileName!=string.Empty) _veditor.Save();
				
				// открываем созданный документ для просмотра
				if(showDocument && !Config.TheInstance.SilenceMode) _veditor.Show();
				else _veditor.Quit();
			} catch{
				_veditor.Quit();
				throw;
			}
		}
		
		protected void _FillXLS(){
			foreach(IElement elem in _document.GetElements()) {
				_ProcessElement(elem, string.Empty);
				if(_controller.IsInterrupted()) return;
			}
		}

		/// <summary>
		/// Обработать элемент
		/// </summary>
		/// <param name="elem">Обрабатываемый элемент</param>
		/// <param name="baseName">Базовое имя, составленное из имен родительских элементов</param>
		protected void _ProcessElement(IElement elem, string baseName){
			if(_controller.IsInterrupted()) return;
			string prefix=GetPrefix(elem, baseName);
			// Cell names are upper-cased paths: with AppPrefix "APP", element "Org" goes to
			// "APP.ORG" and its attribute "city" to "APP.ORG.CITY".
			_veditor.SetCell(prefix.ToUpper(), elem.Value.ToString());

			foreach(IAttribute attr in elem.GetAttributes()){
				string mask_attr = prefix+"."+attr.Name;
				_veditor.SetCell(mask_attr.ToUpper(), attr.Value.ToString());
			}
			_controller.DoStep();
			if(elem.HasChildElements()){
				_controller.UpdateProcess(elem.GetChildElements().Count);
				foreach(Element child in elem.GetChildElements()){
					if(_controller.IsInterrupted()) return;
					_ProcessElement(child, GetBaseName(elem, prefix));
				}
			}
		}
	}
}
