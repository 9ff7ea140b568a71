/*
 * Edits four text-related envelope settings: two flags for special marks and the outgoing number,
 * plus a default post office name and a default sender phone. DataLoad copies the Settings
 * singleton into the controls and DataSave copies them back. No change event is raised, so edits
 * reach Settings only when DataSave is called.
 */
namespace GALRIRIX.PrintEnvelope
{
using System.ComponentModel;
    public class UCEnvelopeText : System.Windows.Forms.UserControl
	{
        private System.Windows.Forms.CheckBox checkAddNoteToAddress;
        private System.Windows.Forms.CheckBox checkAddNumberToNote;
        private System.Windows.Forms.Label lDefault;
        private System.Windows.Forms.Label lPhone;
        private System.Windows.Forms.Label lPostOfficeName;
        private System.Windows.Forms.TextBox txtPhone;
        private System.Windows.Forms.TextBox txtPostOfficeName;
        private System.ComponentModel.Container components = null;

        public UCEnvelopeText()
		{
			InitializeComponent();
		}

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Assigns straight from the controls with no validation, so empty text boxes are stored as
        /// empty strings.
        /// </summary>
        public void DataSave()
		{
            Settings settings = Settings.GetInstance();
            settings.AAddNoteToAddress = this.checkAddNoteToAddress.Checked;
            settings.AAddNumberToNote = this.checkAddNumberToNote.Checked;
            settings.ADefaultPhone = this.txtPhone.Text;
            settings.ADefaultPostOffice = this.txtPostOfficeName.Text;
		}

        /// <summary>
        /// Replaces the contents of all four controls, discarding any unsaved edits.
        /// </summary>
        public void DataLoad()
		{
            Settings settings = Settings.GetInstance();
            this.checkAddNoteToAddress.Checked = settings.AAddNoteToAddress;
            this.checkAddNumberToNote.Checked = settings.AAddNumberToNote;
            this.txtPhone.Text = settings.ADefaultPhone;
            this.txtPostOfficeName.Text = settings.ADefaultPostOffice;
		}
        
        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.checkAddNoteToAddress = new System.Windows.Forms.CheckBox();
            this.checkAddNumberToNote = new System.Windows.Forms.CheckBox();
            this.lDefault = new System.Windows.Forms.Label();
            this.lPhone = new System.Windows.Forms.Label();
            this.lPostOfficeName = new System.Windows.Forms.Label();
            this.txtPhone = new System.Windows.Forms.TextBox();
            this.txtPostOfficeName = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // checkAddNoteToAddress
            // 
            this.checkAddNoteToAddress.Location = new System.Drawing.Point(16, 48);
            this.checkAddNoteToAddress.Name = "checkAddNoteToAddress";
            this.checkAddNoteToAddress.Size = new System.Drawing.Size(276, 24);
            this.checkAddNoteToAddress.TabIndex = 3;
            this.checkAddNoteToAddress.Text = "Добавлять особые отметки к адресу";
            // 
            // checkAddNumberToNote
            // 
            this.checkAddNumberToNote.Location = new System.Drawing.Point(16, 16);
            this.checkAddNumberToNote.Name = "checkAddNumberToNote";
            this.checkAddNumberToNote.Size = new System.Drawing.Size(276, 24);
            this.checkAddNumberToNote.TabIndex = 2;
            this.checkAddNumberToNote.Text = "Добавлять исходящий номер в особые отметки";
            // 
            // lDefault
            // 
            this.lDefault.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lDefault.Location = new System.Drawing.Point(16, 88);
            this.lDefault.Name = "lDefault";
            this.lDefault.Size = new System.Drawing.Size(192, 23);
            this.lDefault.TabIndex = 4;
            this.lDefault.Text = "Использовать по умолчанию:";
            // 
            // lPhone
            // 
            this.lPhone.Location = new System.Drawing.Point(32, 152);
            this.lPhone.Name = "lPhone";
            this.lPhone.Size = new System.Drawing.Size(128, 20);
            this.lPhone.TabIndex = 5;
            this.lPhone.Text = "Телефон отправителя:";
            this.lPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lPostOfficeName
            // 
            this.lPostOfficeName.Location = new System.Drawing.Point(32, 120);
            this.lPostOfficeName.Name = "lPostOfficeName";
            this.lPostOfficeName.Size = new System.Drawing.Size(128, 20);
            this.lPostOfficeName.TabIndex = 6;
            this.lPostOfficeName.Text = "Почтампт:";
            this.lPostOfficeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPhone
            // 
            this.txtPhone.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPhone.Location = new System.Drawing.Point(160, 152);
            this.txtPhone.Name = "txtPhone";
            this.txtPhone.Size = new System.Drawing.Size(136, 20);
            this.txtPhone.TabIndex = 7;
            this.txtPhone.Text = "";
            // 
            // txtPostOfficeName
            // 
            this.txtPostOfficeName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPostOfficeName.Location = new System.Drawing.Point(160, 120);
            this.txtPostOfficeName.Name = "txtPostOfficeName";
            this.txtPostOfficeName.Size = new System.Drawing.Size(136, 20);
            this.txtPostOfficeName.TabIndex = 8;
            this.txtPostOfficeName.Text = "";
            // 
            // UCEnvelopeText
            // 
            this.Controls.Add(this.txtPostOfficeName);
            this.Controls.Add(this.txtPhone);
            this.Controls.Add(this.lPostOfficeName);
            this.Controls.Add(this.lPhone);
            this.Controls.Add(this.lDefault);
            this.Controls.Add(this.checkAddNoteToAddress);
            this.Controls.Add(this.checkAddNumberToNote);
            this.Name = "UCEnvelopeText";
            this.Size = new System.Drawing.Size(312, 192);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
