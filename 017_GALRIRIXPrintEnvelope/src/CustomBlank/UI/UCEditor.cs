/*
 * Hosts one BlankEditor, created in AttachBlank, and exposes its parts to the owner: the two blank
 * views as Views, plus the name control and the two page-image controls for validation. Validation
 * setup and validation checks are passed on to the name control and to each page image.
 * OnZoomReset is raised on load, on every resize and whenever the inner editor raises its own zoom
 * reset, so listeners can refit the views. A key press with Ctrl and Z both down rolls back the
 * shared History.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;

using log4net;

using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
    public class UCEditor : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Backing delegate for OnZoomReset; it is null when nobody is subscribed, which
        /// RaiseZoomReset checks for.
        /// </summary>
        event EventHandler m_OnZoomReset;
        public event EventHandler OnZoomReset { add { m_OnZoomReset += value; } remove { m_OnZoomReset -= value; } }

        /// <summary>
        /// Filled by AttachBlank with the editor's two page-image controls, which are validated in
        /// that order.
        /// </summary>
        private System.Collections.ArrayList _pageImages = new ArrayList();

        protected static ILog log = log4net.LogManager.GetLogger(typeof(UCEditor));

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private BlankName m_BlankName;
        private IView[] m_Views;
        /// <summary>
        /// Usable only after AttachBlank, because m_NotifyEditor is null until then.
        /// </summary>
        public ICustomBlank CurrentBlank { get { return m_NotifyEditor.CurrentBlank; } }
        private BlankEditor m_NotifyEditor;

        public void TraceControlStates()
        {
            // Diagnostic trace, logged at Error level, that wraps the editor's own state dump.
            log.Error("TraceControlStates() {");
            if (m_NotifyEditor != null)
                m_NotifyEditor.TraceControlStates();
            log.Error("TraceControlStates() }");
        }

        public System.Collections.IEnumerable Views
        {
            get
            {
                // Null until AttachBlank has run.
                return m_Views;
            }
        }

        public UCEditor()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // UCEditor
            // 
            this.BackColor = System.Drawing.SystemColors.Control;
            Name = "UCEditor";
            Size = new Size(448, 336);
            this.Load += new EventHandler(this.UCEditor_Load);
        }
        #endregion

        internal void AttachBlank(ICustomBlank blank, string imagesPath)
        {
            log.Error("AttachBlank {");

            // Layout of this control and of the new editor stays suspended while the editor is
            // added and bound, then resumes inner first and outer last.
            SuspendLayout();
            m_NotifyEditor = new BlankEditor();
            m_NotifyEditor.SuspendLayout();

            // 
            // m_NotifyEditor
            //  
            m_NotifyEditor.TraceControlStates();
            m_NotifyEditor.Dock = DockStyle.Fill;
            m_NotifyEditor.TraceControlStates();
            this.Controls.Add(m_NotifyEditor);
            log.Error("Controls.Add(ne);");
            m_NotifyEditor.TraceControlStates();
            // The blank is bound after the editor is already in this control's Controls, with Dock
            // already set to Fill.
            m_NotifyEditor.AttachBlank(blank, imagesPath);
            m_NotifyEditor.TraceControlStates();

            // This order fixes Views: the first element is customBlankView and the second is
            // customBlankView2.
            IList<IView> l = new List<IView>();
            l.Add(m_NotifyEditor.customBlankView);
            l.Add(m_NotifyEditor.customBlankView2);
            m_Views = l.ToArray();

            // Re-raises the editor's zoom reset as this control's own OnZoomReset.
            m_NotifyEditor.OnZoomReset += new EventHandler(m_UCEditor_OnZoomReset);

            m_BlankName = m_NotifyEditor.blankName;

            _pageImages.Add(m_NotifyEditor.pageImage);
            _pageImages.Add(m_NotifyEditor.pageImage1);
            
            this.m_NotifyEditor.ResumeLayout(false);

            log.Error("m_NotifyEditor.ResumeLayout(false);");
            m_NotifyEditor.TraceControlStates();

            log.Error("this.ResumeLayout(false);");

            ResumeLayout(false);

            log.Error("AttachBlank }");

        }

        public void InitializeValidation(EventHandler handler)
        {
            // Throws if AttachBlank has not been called, since m_BlankName is null until then.
            m_BlankName.InitializeValidation(handler);
            foreach (PageImage page in _pageImages)
            {
                page.InitializeValidation(handler);
            }
        }

        public void ValidateControls(GALRIRIX.Common.ValidationContext validator, BlankName.NameAlreadyExists CheckIfNameAlreadyExists)
        {
            m_BlankName.ValidateControls(validator, CheckIfNameAlreadyExists);
            foreach (PageImage page in _pageImages)
            {
                page.ValidateControls(validator);
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Every size change asks listeners to refit the views.
            RaiseZoomReset();
        }

        private void RaiseZoomReset()
        {
            if (m_OnZoomReset != null)
                m_OnZoomReset(this, new EventArgs());
        }

        private void m_UCEditor_OnZoomReset(object sender, EventArgs e)
        {
            RaiseZoomReset();
        }

        protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            // Both key states must be negative for the rollback to run.
            if ((CommonUtils.GetKeyState(Keys.ControlKey) < 0) && (CommonUtils.GetKeyState(Keys.Z) < 0))
                History.Instance.Rollback();
        }

        private void UCEditor_Load(object sender, EventArgs e)
        {
            // Also raised on load, so listeners can fit the views when the control first appears.
            RaiseZoomReset();
        }
    }
}
