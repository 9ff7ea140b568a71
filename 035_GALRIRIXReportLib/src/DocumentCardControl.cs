/*
 * Shows one document for editing. Bind stores the document and creates a GenerationController in
 * editing mode, which evaluates the visible elements at once. Bind then builds one widget per
 * non-AUTO element inside a scrolling panel. OnGenerate, used as an event handler, first has every
 * widget write its edits into the document's context. It then runs generation with the parent form
 * as owner of the progress dialog. Bind must be called first; before that, OnGenerate throws.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for DocumentCardControl.
	/// </summary>
	public class DocumentCardControl : System.Windows.Forms.UserControl, IDocumentCard {
	//==================================================================
		private System.Windows.Forms.Panel panel;
		private System.Windows.Forms.Label label;
		private System.Windows.Forms.TextBox caption;

		protected IDocument _document;
		protected IGenerationController _controller;
		protected Hashtable _widgets;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
	
		/// <summary>
		/// READY until Bind is called, FILLING from then on. Nothing in this class sets it back.
		/// </summary>
		protected enum State: int { READY = 0, FILLING };
		protected State _state = State.READY;

		public DocumentCardControl() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.panel = new System.Windows.Forms.Panel();
			this.label = new System.Windows.Forms.Label();
			this.caption = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// panel
			// 
			this.panel.AutoScroll = true;
			this.panel.DockPadding.Left = 5;
			this.panel.DockPadding.Right = 5;
			this.panel.DockPadding.Top = 5;
			this.panel.Location = new System.Drawing.Point(0, 35);
			this.panel.Name = "panel";
			this.panel.Size = new System.Drawing.Size(500, 8);
			this.panel.TabIndex = 0;
			// 
			// label
			// 
			this.label.Location = new System.Drawing.Point(4, 4);
			this.label.Name = "label";
			this.label.Size = new System.Drawing.Size(88, 16);
			this.label.TabIndex = 1;
			this.label.Text = "Наименование:";
			// 
			// caption
			// 
			this.caption.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.caption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.caption.Location = new System.Drawing.Point(107, 4);
			this.caption.Multiline = true;
			this.caption.Name = "caption";
			this.caption.ReadOnly = true;
			this.caption.Size = new System.Drawing.Size(384, 28);
			this.caption.TabIndex = 2;
			this.caption.TabStop = false;
			this.caption.Text = "";
			this.caption.TextChanged += new System.EventHandler(this.OnChangeCaption);
			// 
			// DocumentCardControl
			// 
			this.Controls.Add(this.caption);
			this.Controls.Add(this.label);
			this.Controls.Add(this.panel);
			this.Name = "DocumentCardControl";
			this.Size = new System.Drawing.Size(500, 48);
			this.ResumeLayout(false);
		}
		#endregion


	//-------------------------------------
		public void Bind(IDocument doc) {
			this._state = State.FILLING;
			this._document = doc;
			// Because editing is true, the controller evaluates visible elements now and leaves
			// only hidden ones for Generate.
			this._controller = new GenerationController(doc, true);
			this._UpdateControls();
		}
		
		public void OnGenerate(object sender, EventArgs e) {
 			if (this._state == State.FILLING) {
 				// Widgets are visited in Hashtable order, not element order.
 				foreach(IElementWidget gew in this._widgets.Values) {
 					gew.ApplyChanges(this._document.Context);
 				}
				this._controller.Generate(this.ParentForm);
			} else throw new ApplicationException("Nothing to generate: document not binded to editor!");
		}

		protected void _UpdateControls() {
			caption.Text = this._document.Name.Trim();
			_widgets = new Hashtable();
			SuspendLayout();
			// clean up
			panel.Size = new Size(panel.Size.Width, 0);
			int panelh = 0;
			foreach(IElement elem in this._document.GetElements()) {
				if (elem.Kind == ElementKind.AUTO) continue;
				IElementWidget gew = WidgetFactory.TheInstance.Produce(elem.Name);
				// The produced widget must be a UserControl, or this cast throws
				// InvalidCastException.
				UserControl ctl = (UserControl)gew;
				// Keyed by element, so each element has exactly one widget.
				_widgets[elem] = gew;
				gew.Bind(elem);
				gew.Parent = panel;
				gew.Dock = DockStyle.Top;
				// The panel grows by each widget's height plus the top padding until it reaches
				// 400, then stops growing. For example, widgets of height 150 with padding 5 give
				// 155, 310, then 465, which stays. AutoScroll reaches the widgets beyond that.
				if (panelh < 400) panelh += ctl.Size.Height+panel.DockPadding.Top;
			}
			panel.Size = new Size(panel.Size.Width, panelh);
			// Height is a 40-pixel header plus the panel. Width gains the panel's left and right
			// padding.
			Size = new Size(Size.Width+panel.DockPadding.Left+panel.DockPadding.Right,
				40+panel.Size.Height);
			ResumeLayout();
		}

		private void OnChangeCaption(object sender, System.EventArgs e) {
		}
	}
}
