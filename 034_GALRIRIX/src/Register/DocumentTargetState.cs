/*
 * One row of a document's stage list: a label, a checkbox for whether the stage is reached and a
 * text box with its date. Ticking the box fills in today's date when the text is empty, and
 * unticking erases it; validation works the other way, setting the box from whether date text is
 * present. Changed tells the parent whether the row was altered, either through the checkbox or by
 * a date edit that passed validation.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Register
{
    using GALRIRIX.Common;
    using GALRIRIX.Common.Controls;
    using GALRIRIX.Common.DataMap;

    public class DocumentTargetState : System.Windows.Forms.UserControl
    {
	    #region properties
	    public bool State
	    {
		    get{ return this.checkState.Checked; }
            set { this.checkState.Checked = value; }
	    }

	    public DateTime Date
	    {
		    get{ return StringUtil.ParseDate(this.textDateStateChanged.Text); }
		    set
		    {
				this.textDateStateChanged.Text = StringUtil.FormatDate(value);
		    }
	    }

	    public override string Text
	    {
		    get { return this.label.Text; }
		    set { this.label.Text = value; }
	    }

	    public bool ReadOnly
	    {
		    get { return this.textDateStateChanged.ReadOnly; }
		    set 
		    {
			    // One statement sets the text box's ReadOnly and disables the checkbox whenever
			    // the row is read-only.
			    checkState.Enabled = !(this.textDateStateChanged.ReadOnly = value);
		    }
	    }
	    #endregion


	    #region private fields
	    private GALRIRIX.Common.Controls.DatePicker dpDateStateChanged;
	    private System.Windows.Forms.TextBox textDateStateChanged;
	    private System.Windows.Forms.Label label;
	    private System.Windows.Forms.CheckBox checkState;
	    #endregion

        public DocumentTargetState()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();
            checkState.CheckedChanged += new System.EventHandler(ControlValidating);
        }

        #region Component Designer generated code
	    private void InitializeComponent()
	    {
			this.label = new System.Windows.Forms.Label();
			this.textDateStateChanged = new System.Windows.Forms.TextBox();
			this.dpDateStateChanged = new GALRIRIX.Common.Controls.DatePicker();
			this.checkState = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// label
			// 
			this.label.AutoSize = true;
			this.label.Location = new System.Drawing.Point(0, 2);
			this.label.Name = "lblStateName";
			this.label.Size = new System.Drawing.Size(61, 16);
			this.label.TabIndex = 0;
			this.label.Text = "Состояние";
			// 
			// textDateStateChanged
			// 
			this.textDateStateChanged.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.textDateStateChanged.Location = new System.Drawing.Point(128, 0);
			this.textDateStateChanged.Name = "textDateStateChanged";
			this.textDateStateChanged.TabIndex = 2;
			this.textDateStateChanged.Text = "";
			// 
			// dpDateStateChanged
			// 
			this.dpDateStateChanged.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.dpDateStateChanged.Location = new System.Drawing.Point(238, 2);
			this.dpDateStateChanged.Name = "dpDateStateChanged";
			this.dpDateStateChanged.Size = new System.Drawing.Size(16, 16);
			this.dpDateStateChanged.TabIndex = 0;
			this.dpDateStateChanged.TabStop = false;
			// 
			// checkState
			// 
			this.checkState.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.checkState.Location = new System.Drawing.Point(104, 0);
			this.checkState.Name = "checkState";
			this.checkState.Size = new System.Drawing.Size(16, 20);
			this.checkState.TabIndex = 1;
			// 
			// DocumentTargetState
			// 
			this.Controls.Add(this.checkState);
			this.Controls.Add(this.dpDateStateChanged);
			this.Controls.Add(this.textDateStateChanged);
			this.Controls.Add(this.label);
			this.Name = "DocumentTargetState";
			this.Size = new System.Drawing.Size(256, 21);
			this.ResumeLayout(false);

	    }
	    #endregion

	    public void DataLoad(DateTime dateStateChanged, bool state)
	    {
            // State goes first so the explicit Date overwrites any date the checkbox handler
            // filled in.
            State = state;
			Date  = dateStateChanged;
	    }
	    
	    private void ControlValidating(object sender, System.EventArgs e)
	    {
		    // Casts sender to CheckBox, so it can be wired only to checkState's event.
		    if (!((CheckBox)sender).Checked)
		    {
				textDateStateChanged.Text = string.Empty;
		    }
		    else if (textDateStateChanged.Text == string.Empty)
		    {
				textDateStateChanged.Text = GALRIRIX.Common.StringUtil.FormatDate(DateTime.Now);
		    }
		    changed = true;
	    }

	    public void InitializeValidation(EventHandler handler)
	    {
		    this.textDateStateChanged.TextChanged	+= handler;
	    }

	    public void ValidateControls(ValidationContext m_Validator)
	    {
		    m_Validator.ValidateDate(this.textDateStateChanged);
		    // Checkbox follows the date text, so typing or clearing a date checks or unchecks the
		    // stage; that sync alone does not mark the row changed.
		    bool wasChanged = changed;
		    this.checkState.Checked = this.textDateStateChanged.Text != string.Empty;

		    // Marks the row changed when the date was edited and validation passed; an earlier
		    // change is kept.
		    changed = wasChanged || (m_Validator.Validated && this.textDateStateChanged.Modified);
	    }

	    protected ValidationContext m_Validator;
	    /// <summary>
	    /// Only ever set to true or kept, so once set it stays true for this control's lifetime.
	    /// </summary>
	    private bool changed;
	    public bool Changed
	    {
		    get { return changed; }
	    }
    }
}
