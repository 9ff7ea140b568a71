/*
 * Runs one document generation on a worker thread while the calling thread shows progress and
 * waits. Generate resets the state and counts steps: the hidden elements, plus the visible ones
 * when not in editing mode. It then initializes the engine and starts _Generate. _Generate
 * evaluates elements under a lock on the document, calls the engine, and always ends in _Finish.
 * State moves from READY to GENERATING, possibly to INTERRUPTED, then back to READY, and each API
 * method throws when called in the wrong state. A Cancel result sets INTERRUPTED, and the worker
 * checks for it between elements and between stages. An exception on the worker is stored and
 * thrown again, wrapped, on the calling thread after Join.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;

using TRACE = System.Diagnostics.Trace;
using Debug = System.Diagnostics.Debug;
using Assert = System.Diagnostics.Debug;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for GenerationController.
	/// </summary>
	public class GenerationController: IGenerationController {
	//=========================================================
		static protected log4net.ILog _log = log4net.LogManager.GetLogger("Generator");
		protected IDocument _document;
		protected IGenerationEngine _engine;
		protected ArrayList _invisibleElements;
		protected ArrayList _visibleElements;
		protected bool _editing = false;
		protected string _dstFileName = string.Empty;
		protected enum State { READY = 0, GENERATING = 1, INTERRUPTED = 2 }
		/// <summary>
		/// Volatile because the worker thread writes it and the calling thread reads it.
		/// </summary>
		protected volatile State _state = State.READY;
		protected volatile Exception _threadException = null;
		/// <summary>
		/// Total progress steps. GenerationInit sends this number, which GenerationView uses as its
		/// progress bar maximum.
		/// </summary>
		protected int _genSteps = 0;
		protected bool _showdocument = true;
		/// <summary>
		/// Keeps the fact of an interruption after _Reset has set the state back to READY, so
		/// Generate can return it.
		/// </summary>
		protected bool _isinterrupted = false;

		public event GenerationEventHandler GenerationInit;
		public event GenerationEventHandler GenerationUpdate;
		public event EventHandler GenerationStep;
		public event EventHandler GenerationFinish;

		public GenerationController(IDocument doc, bool editing, string dstFileName, bool showDocument) {
			this._showdocument = showDocument;
			this._dstFileName = dstFileName;
			_InitController(doc, editing);
		}

		public GenerationController(IDocument doc, bool editing, string dstFileName) {
			this._dstFileName = dstFileName;
			_InitController(doc, editing);
		}
		
		public GenerationController(IDocument doc, bool editing) {
			_InitController(doc, editing);
		}

		private void _InitController(IDocument doc, bool editing) {
			_Reset();
			this._document = doc;
			this._editing = editing;
			// An unknown engine key throws here, so the controller is never built without an
			// engine.
			this._engine = EngineFactory.TheInstance.Produce(this._document.Engine);
			this._invisibleElements = new ArrayList();
			this._visibleElements = new ArrayList();
			foreach (IElement elem in this._document.GetElements()) {
				if (elem.Kind == ElementKind.AUTO) {
					// AUTO elements get a reference back to this controller. The cast requires
					// each of them to be an Element.
					this._invisibleElements.Add(elem);
					((Element)elem).Controller = this;
				} else this._visibleElements.Add(elem);
			}
			// Editing mode evaluates visible elements once, now and without progress, so their
			// values exist before widgets are bound to them.
			if (_editing) _PrepareDocumentElements(false);
		}
			
	//----- API
		public void RegisterProcess(int nsteps) {
			Debug.Assert(nsteps >= 0, "Constraint: nsteps >= 0");
 			// Steps can only be added before generation starts, for example by the engine during
 			// Initialize.
 			if (_state == State.READY) _genSteps += nsteps;
 			else throw new ApplicationException("Can't register process: generation already started");
		}
		
		public void UpdateProcess(int nsteps) {
			Debug.Assert(nsteps >= 0, "Constraint: nsteps >= 0");
 			if (_state == State.GENERATING) {
 				_genSteps += nsteps;
 				// The GenerationView subscriber raises its progress bar maximum by this amount.
 				if (GenerationUpdate != null) GenerationUpdate(this, new GenerationEventArgs(nsteps));
 			} else throw new ApplicationException("Can't update process: generation not started");
		}
		
		public bool IsInterrupted() {
			return _state == State.INTERRUPTED;
		}

		public void DoStep() {
			if (_state == State.GENERATING) {
				TRACE.WriteLine("GenerationController: step throw generation");
				if (GenerationStep != null) GenerationStep(this, EventArgs.Empty);
			} else throw new ApplicationException("Can't do step: generation not started");
		}

		protected void _Reset() {
			this._genSteps = 0;
			this._state = State.READY;
			// Adds zero in the READY state, so it changes nothing.
			RegisterProcess(0);
		}
		
		protected void _Start() {
			if (_state == State.READY) {
				TRACE.WriteLine("GenerationController: start generation ...");
				_state = State.GENERATING;
				if (GenerationInit != null) GenerationInit(this, new GenerationEventArgs(this._genSteps));
			} else throw new ApplicationException("Can't start: generation already started");
		}
		
		protected void _Finish() {
			if (_state == State.GENERATING || _state == State.INTERRUPTED) {
				TRACE.WriteLine("GenerationController: finish generation");
				// The state is already READY again when GenerationFinish is raised.
				_Reset();
				if (GenerationFinish != null) GenerationFinish(this, EventArgs.Empty);
			} else throw new ApplicationException("Can't finish: generation not started");
		}
		
		protected void _Abort() {
			if (_state == State.GENERATING) {
				// Only the worker's checks act on this; the thread itself is not stopped.
				_state = State.INTERRUPTED;
				_isinterrupted = true;
			} else throw new ApplicationException("Can't abort: generation not started");
		}
		
		protected void _PrepareDocumentElements(bool showProgress) {
			_log.Debug("Eval visible document parameters ...");
 			_EvalElements(this._visibleElements, showProgress);
		}
		
		protected void _EvalHiddenElements(bool showProgress) {
			_log.Debug("Eval invisible document parameters ...");
 			_EvalElements(this._invisibleElements, showProgress);
		}
		
		protected void _EvalElements(ICollection elems, bool showProgress) {
			foreach (IElement elem in elems) {
				// Checked before each element. Elements after an interruption are neither
				// evaluated nor counted as a step.
				if (IsInterrupted()) return;
				if (showProgress) DoStep();
				elem.Eval(_document.Context);
			}
		}

	//--- Control
	//----------------------------------------------------
		public bool Generate() {
			return Generate((Form)null);
		}

		public bool Generate(Form parentForm) {
			_PrepareProcess();
			// The view subscribes to the events before the thread starts, so it cannot miss
			// GenerationInit.
			Form viewForm = new GenerationView(this);
			Thread t = _StartThread();
			// In silence mode no dialog is shown, and the call only waits for the worker.
			if (!Config.TheInstance.SilenceMode) {	
 				DialogResult res = DialogResult.Cancel;
				if (parentForm != null) res = viewForm.ShowDialog(parentForm);
				else {
					viewForm.StartPosition = FormStartPosition.CenterScreen;
					res = viewForm.ShowDialog();
				}
				// The dialog also returns when the thread finishes by itself; aborting only while
				// the thread is alive and the state is still GENERATING keeps _Abort from throwing.
				if (res == DialogResult.Cancel && t.IsAlive && _state == State.GENERATING) _Abort();
			}
			// Join also waits after Cancel, until the worker reaches its next check.
			_AbortThread(t);
			return _isinterrupted;
		}
		
		public bool Generate(IProgressItemCtl ctlProgres) {
			_PrepareProcess();
			Thread t = _StartThread();
			if (!Config.TheInstance.SilenceMode) {	
 				DialogResult res = DialogResult.Cancel;
 				// Pumps window messages until the control reports a result.
 				while (ctlProgres.Result == DialogResult.None) 
					Application.DoEvents();
				res = ctlProgres.Result;
				if (res == DialogResult.Cancel && t.IsAlive && _state == State.GENERATING) _Abort();
			}
			_AbortThread(t);
			return _isinterrupted;
		}

		private void _PrepareProcess() {
			_Reset();
			this._threadException = null;
			this._isinterrupted = false;
			// For example, 3 hidden and 4 visible elements outside editing mode give 7 steps,
			// before any the engine adds.
			RegisterProcess(this._invisibleElements.Count);
			if (!_editing)
				RegisterProcess(this._visibleElements.Count);
			// The engine receives this controller, so it can register its own steps while the
			// state is still READY.
			_engine.Initialize(this._document, this);
		}

		private Thread _StartThread() {
			Thread t = new Thread(new ThreadStart(_Generate));
			t.Start();
			return t;
		}
		
		private void _AbortThread(Thread t) {
			t.Join();
			// The worker's exception becomes the inner exception, so its original type and stack
			// remain available to the caller.
			if (this._threadException != null) throw new ApplicationException("Exception in generating thread", this._threadException);
			_Reset();
		}
		
		protected void _Generate() {
			try {
				try {
					_Start();
					// The lock is held through evaluation and the engine call.
					lock(this._document) {	// lock document to ensure correct concurrency
						_log.Debug("Eval elements...");
						if (IsInterrupted()) return;
						// In editing mode the visible elements were already evaluated when the
						// controller was built.
						if (!_editing) _PrepareDocumentElements(true);
						if (IsInterrupted()) return;
						_EvalHiddenElements(true);
						_log.Debug("Calling engine...");
						if (IsInterrupted()) return;
						// With a destination file, the engine writes there and shows the result if
						// _showdocument is set. Otherwise the engine chooses its own output.
						if (this._dstFileName != string.Empty) this._engine.Generate(this._dstFileName, _showdocument);
						else this._engine.Generate();
						if (IsInterrupted()) return;
						DoStep();
					}
				} catch(Exception e) {
					// Stored instead of thrown, so _Finish still runs and the caller can see the
					// error after Join.
					this._threadException = e;
					Config.Log.Error("Error in generating thread", e);
				}
			} finally {
				_Finish();
			}
		}
	}
}
