/*
 * Builds the Word report through HTML. The document writes a temporary file, which Word opens
 * unless silence mode is set. The file is deleted afterwards unless skeleton mode keeps it for
 * inspection. Two progress steps are registered, one for each DoStep taken in Generate.
 */
namespace GALRIRIX.ReportLib{
	/// <summary>
	/// Генерация WordXslt
	/// </summary>
	public class GenerationEngineWordXslt : GenerationEngineBase, IGenerationEngine {
		protected MSWordEditor _veditor;
		
		public GenerationEngineWordXslt(){
			_veditor = new MSWordEditor();
			_editor = _veditor;
		}
		
		public void Initialize(IDocument doc, IGenerationController controller){ 
			_document=doc; _controller=controller; 
			_controller.RegisterProcess(2);
		}
		
		public void Generate(){ Generate(string.Empty); }
		public void Generate(string dstFileName){ Generate(dstFileName, true); }
		public void Generate(string dstFileName, bool showDocument){
			try{ 
				if(_IsInterrupted())return;
				_controller.DoStep();

				string tmpFileName = ((Document)_document)._CreateHtmlContent();
				if(_IsInterrupted())return;
				_controller.DoStep();

				if(!Config.TheInstance.SilenceMode) { 
					_veditor.ShowDocument=showDocument;
					_veditor.OpenHtml(tmpFileName, dstFileName, _document.Name);
				}
				
				// The deletion also runs in silence mode, where the file was never opened.
				if(!Config.TheInstance.SkeletonMode) System.IO.File.Delete(tmpFileName);
			} catch{
				_editor.Quit();
				throw;
			}
		}
	}
}
