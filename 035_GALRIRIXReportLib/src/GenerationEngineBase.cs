using System;

namespace GALRIRIX.ReportLib{
	/// <summary>
	/// Базовый класс для движков генерации
	/// </summary>
	public abstract class GenerationEngineBase{ 
		protected IDocumentEditor _editor;
		protected IDocument _document;
		protected IGenerationController _controller;
		
		/// <summary>
		/// Проверка на прерывание операций
		/// </summary>
		/// <returns>Если прерывание - true, иначе - false</returns>
		protected bool _IsInterrupted(){
			// Cancelling also closes the editor, so callers just return after a true result.
			if(_controller.IsInterrupted()) { 
				_editor.Quit();
				return true;
			}
			return false;
		}

		/// <summary>
		/// Получить префикс для ячейки/поля для элемента
		/// </summary>
		/// <param name="elem"></param>
		/// <param name="baseName">Базовое имя, составленное из имен родительских элементов</param>
		/// <returns></returns>
		protected string GetPrefix(IElement elem, string baseName){
			string prefix="";
			if(Config.TheInstance.AppPrefix!=string.Empty) prefix = prefix+Config.TheInstance.AppPrefix+".";
			if(baseName!=string.Empty) prefix=prefix+baseName+".";
			prefix+=elem.Name;
			return prefix;
		}
		
		/// <summary>
		/// Изменить базовое имя, составленное из имен родительских элементов
		/// </summary>
		/// <param name="elem">Текущий элемент</param>
		/// <param name="prefix">Текущий префикс для ячейки/поля для элемента</param>
		/// <returns></returns>
		protected string GetBaseName(IElement elem, string prefix){
			string baseName = Config.TheInstance.AppPrefix==string.Empty ? prefix : elem.Name;
			string tmp = Config.TheInstance.AppPrefix+".";
			if(prefix.StartsWith(tmp))
				baseName = prefix.Substring(tmp.Length, prefix.Length-tmp.Length);
			return baseName;
		}
	}
}
