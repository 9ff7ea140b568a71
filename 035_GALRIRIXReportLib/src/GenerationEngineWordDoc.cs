/*
 * Fills a Word document from a report document. The skeleton is written, the blank and form are
 * opened and the fields indexed. The document's XML form is passed to InsertFiles, and each
 * top-level element with children fills its repeating block. Every element value and attribute
 * then goes into the field named by its dotted path. Fields are hidden before the optional save,
 * and the editor is quit on interruption or any exception. Progress takes one step per element,
 * with child counts added as they are reached.
 */
using System;

namespace GALRIRIX.ReportLib{
	/// <summary>
	/// Генерация WordDoc
	/// </summary>
	public class GenerationEngineWordDoc : GenerationEngineBase, IGenerationEngine {
		protected MSWordEditor _veditor;
		
		public GenerationEngineWordDoc(){
			_veditor = new MSWordEditor();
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

				_document.WriteSkeleton(Document.GetSkeletonFileName("doc", "doc"));
				_veditor.OpenDoc(_document.Blank, _document.Form, _document.Name, dstFileName);
				
				if(_IsInterrupted())return;

				_veditor.IndexFields();
	 
				if(_IsInterrupted())return;
				_controller.DoStep();
				_veditor.InsertFiles(_document.ConvertToXmlDom());
				_FillDoc();
				if(_IsInterrupted())return;

				_veditor.HideFields();	// скрываем все поля
				if(dstFileName!=string.Empty) _veditor.Save();
				// открываем созданный документ для просмотра
				if(showDocument && !Config.TheInstance.SilenceMode) _veditor.Show();
				else _veditor.Quit();
			} catch{
				_veditor.Quit();
				throw;
			}
		}
		
		protected void _FillDoc(){
			foreach(IElement elem in _document.GetElements()) {
				if(elem.HasChildElements()){
					if(_controller.IsInterrupted())return;
					// The repeating block is found by label: an element "Items" uses
					// "FOREACH_ITEMS".
					string label = "FOREACH_"+elem.Name.ToUpper();
					_veditor.InsertXmlData(_controller, label, elem);
				}
				_ProcessElement(elem, string.Empty);
				if(_controller.IsInterrupted())return;
			}
		}

		/// <summary>
		/// Обработать элемент
		/// </summary>
		/// <param name="elem">Обрабатываемый элемент</param>
		/// <param name="baseName">Базовое имя, составленное из имен родительских элементов</param>
		protected void _ProcessElement(IElement elem, string baseName){
			if(_controller.IsInterrupted()) return;
			_controller.DoStep();
			string prefix=GetPrefix(elem, baseName);
			// Field names follow the same upper-cased path as the Excel cells, e.g. "APP.ORG.CITY"
			// for attribute city of element Org under prefix APP.
			_veditor.SetField(prefix.ToUpper(), elem.Value.ToString());

			foreach(IAttribute attr in elem.GetAttributes()){
				string mask_attr = prefix+"."+attr.Name;
				_veditor.SetField(mask_attr.ToUpper(), attr.Value);
			}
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
