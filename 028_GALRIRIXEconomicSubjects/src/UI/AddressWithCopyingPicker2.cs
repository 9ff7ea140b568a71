/*
 * An address picker subclass that adds a row of three links, legal, actual and postal, under the
 * address fields for copying an address from one of them. The links do no copying themselves:
 * InitEvents attaches the caller's handler to all three, and that handler tells them apart by
 * sender. SetCopySources, and the wrappers that call it, choose which links are enabled and store
 * those choices in flags. The ReadOnly setter brings those stored choices back when editing is
 * allowed again. GetAddress builds a standalone Address object from the current field values.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Common.Controls;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Summary description for AddressWithCopyingPicker2.
    /// </summary>
    public class AddressWithCopyingPicker2 : GALRIRIX.Common.Controls.AddressPicker
    {
        private System.Windows.Forms.Label lblCopy;
        private System.Windows.Forms.Label lblOr;
        /// <summary>
        /// Remember which links SetCopySources allowed, so that ReadOnly = false can bring back exactly that
        /// set rather than enabling all three.
        /// </summary>
        private bool fViewLegal = true;
        private bool fViewPost  = true;
        private bool fViewFact  = true;

        private System.Windows.Forms.LinkLabel lnkLegal;
        private System.Windows.Forms.Label lblComma;
        private System.Windows.Forms.LinkLabel lnkFact;
        private System.Windows.Forms.LinkLabel lnkPost;
        private System.ComponentModel.Container components = null;

        public AddressWithCopyingPicker2()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();
            // For an interface type, default(...) is null, so the base DataLoad runs once at
            // construction with no address.
            DataLoad(default(IAddressWithCustomProvince));
        }

        /// <summary>
        /// Passes this control itself to the checker, because here the address fields belong to the
        /// control rather than to a child picker.
        /// </summary>
        public void InitMaxLengthForControlsByChecker(AddressLengthFieldsChecker c)
        {
            c.SetMaxLengthForControls(this);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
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
        private void InitializeComponent()
        {
            this.lblCopy = new System.Windows.Forms.Label();
            this.lnkLegal = new System.Windows.Forms.LinkLabel();
            this.lblComma = new System.Windows.Forms.Label();
            this.lnkFact = new System.Windows.Forms.LinkLabel();
            this.lblOr = new System.Windows.Forms.Label();
            this.lnkPost = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(0, 48);
            // 
            // txtAddr
            // 
            this.txtAddr.Location = new System.Drawing.Point(48, 48);
            this.txtAddr.Size = new System.Drawing.Size(336, 21);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(0, 27);
            // 
            // txtCity
            // 
            this.txtCity.Location = new System.Drawing.Point(108, 24);
            this.txtCity.Size = new System.Drawing.Size(276, 21);
            // 
            // cmbRegion
            // 
            this.cmbRegion.Size = new System.Drawing.Size(18, 21);
            // 
            // textBoxRegion
            // 
            this.textBoxRegion.Size = new System.Drawing.Size(224, 21);
            // 
            // lblCopy
            // 
            this.lblCopy.Location = new System.Drawing.Point(0, 72);
            this.lblCopy.Name = "lblCopy";
            this.lblCopy.Size = new System.Drawing.Size(122, 16);
            this.lblCopy.TabIndex = 14;
            this.lblCopy.Text = "Скопировать адрес из";
            // 
            // lnkLegal
            // 
            this.lnkLegal.Location = new System.Drawing.Point(122, 72);
            this.lnkLegal.Name = "lnkLegal";
            this.lnkLegal.Size = new System.Drawing.Size(97, 16);
            this.lnkLegal.TabIndex = 15;
            this.lnkLegal.TabStop = true;
            this.lnkLegal.Text = "юридического";
            // 
            // lblComma
            // 
            this.lblComma.Location = new System.Drawing.Point(199, 72);
            this.lblComma.Name = "lblComma";
            this.lblComma.Size = new System.Drawing.Size(10, 16);
            this.lblComma.TabIndex = 16;
            this.lblComma.Text = ",";
            //
            // lnkFact
            // 
            this.lnkFact.Location = new System.Drawing.Point(210, 72);
            this.lnkFact.Name = "lnkFact";
            this.lnkFact.Size = new System.Drawing.Size(80, 16);
            this.lnkFact.TabIndex = 17;
            this.lnkFact.TabStop = true;
            this.lnkFact.Text = "фактического";
            // 
            // lblOr
            // 
            this.lblOr.Location = new System.Drawing.Point(291, 72);
            this.lblOr.Name = "lblOr";
            this.lblOr.Size = new System.Drawing.Size(25, 16);
            this.lblOr.TabIndex = 18;
            this.lblOr.Text = "или";
            // 
            // lnkPost
            // 
            this.lnkPost.Location = new System.Drawing.Point(317, 72);
            this.lnkPost.Name = "lnkPost";
            this.lnkPost.Size = new System.Drawing.Size(63, 16);
            this.lnkPost.TabIndex = 19;
            this.lnkPost.TabStop = true;
            this.lnkPost.Text = "почтового";
            // 
            // AddressWithCopyingPicker2
            // 
            this.AutoScroll = false;
            this.Controls.Add(this.lnkPost);
            this.Controls.Add(this.lblOr);
            this.Controls.Add(this.lnkFact);
            this.Controls.Add(this.lblComma);
            this.Controls.Add(this.lnkLegal);
            this.Controls.Add(this.lblCopy);
            this.Name = "AddressWithCopyingPicker2";
            this.Size = new System.Drawing.Size(384, 88);
            this.Controls.SetChildIndex(this.label12, 0);
            this.Controls.SetChildIndex(this.label11, 0);
            this.Controls.SetChildIndex(this.label9, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.lblCopy, 0);
            this.Controls.SetChildIndex(this.lnkLegal, 0);
            this.Controls.SetChildIndex(this.lblComma, 0);
            this.Controls.SetChildIndex(this.lnkFact, 0);
            this.Controls.SetChildIndex(this.lblOr, 0);
            this.Controls.SetChildIndex(this.lnkPost, 0);
            this.Controls.SetChildIndex(this.txtAddr, 0);
            this.Controls.SetChildIndex(this.txtIndex, 0);
            this.Controls.SetChildIndex(this.txtCity, 0);
            this.Controls.SetChildIndex(this.cmbRegion, 0);
            this.Controls.SetChildIndex(this.textBoxRegion, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// The handler is attached to Click, not LinkClicked. Each call adds another subscription,
        /// so calling this or any method that uses it twice makes every link click run the handler
        /// twice.
        /// </summary>
        public void InitEvents(EventHandler linkClick)
        {
            lnkLegal.Click += linkClick;
            lnkFact.Click += linkClick;
            lnkPost.Click += linkClick;
        }

        #region Visibility-режимы
        /// <summary>
        /// Задаёт, из каких адресов (юридического, фактического, почтового) можно скопировать адрес
        /// </summary>
        internal void SetCopySources(bool isLegal, bool isFact, bool isPost)
        {
            // The flags are stored as well as applied so that the ReadOnly setter can restore
            // exactly this set after read-only mode has disabled all three links.
            fViewLegal = isLegal;
            fViewFact = isFact;
            fViewPost = isPost;
            lnkLegal.Enabled = isLegal;
            lnkFact.Enabled = isFact;
            lnkPost.Enabled = isPost;
            // These limits are set on every call, so whichever runs later, this method or the
            // checker in InitMaxLengthForControlsByChecker, decides the final MaxLength values.
            txtCity.MaxLength = 60;
            txtAddr.MaxLength = 250;
        }
        /// <summary>
        /// Адрес можно скопировать из фактического или почтового
        /// </summary>
        internal void justFact()
        {
            // This disables the legal link and leaves the actual and postal links enabled.
            SetCopySources(false, true, true);
        }
        /// <summary>
        /// Адрес можно скопировать из юридического или почтового
        /// </summary>
        internal void JustLegal()
        {
            // This disables the actual link and leaves the legal and postal links enabled.
            SetCopySources(true, false, true);
        }
        /// <summary>
        /// Адрес можно скопировать из юридического или фактического
        /// </summary>
        internal void JustPost()
        {
            // This disables the postal link and leaves the legal and actual links enabled.
            SetCopySources(true, true, false);
        }

        internal void justFactWithInit(EventHandler linkClick)
        {
            // The links are enabled or disabled first, and the handler is attached afterwards. All
            // three links get the handler, including the disabled one.
            this.justFact();
            this.InitEvents(linkClick);
        }
        internal void JustLegalWithInit(EventHandler linkClick)
        {
            this.JustLegal();
            this.InitEvents(linkClick);
        }
        internal void JustPostWithInit(EventHandler linkClick)
        {
            this.JustPost();
            this.InitEvents(linkClick);
        }

        /// <summary>
        /// Для юридического, фактического и почтового адреса: копировать можно из двух других.
        /// </summary>
        public void SetLinksDataUpdaterForLegal(EventHandler linkClick) { SetCopySources(false, true, true); InitEvents(linkClick); }
        /// <summary>
        /// Like the Just* wrappers, this enables two links and attaches the handler. Here the legal
        /// and postal links are enabled and the actual link is disabled.
        /// </summary>
        public void SetLinksDataUpdaterForFact(EventHandler linkClick) { SetCopySources(true, false, true); InitEvents(linkClick); }
        public void SetLinksDataUpdaterForPost(EventHandler linkClick) { SetCopySources(true, true, false); InitEvents(linkClick); }

        #endregion Visibility-режимы

        public void ValidateControls(ValidationContext m_Validator)
        {
            // IsRequired is forced to false before the base validation runs, so this picker is
            // never treated as a required field, whatever a caller set earlier.
            IsRequired = false;
            base.ValidateControls(m_Validator);
        }

        /// <summary>
        /// Создаёт БИЗНЕСовый адрес, без отношения к какой либо сущности
        /// </summary>
        /// <returns>Возвращет объект "Адрес"</returns>
        public Address GetAddress()
        {
            Address addr = new Address();
            // DataSave fills the new object through its IAddressWithCustomProvince view. The
            // result is not linked to any entity until the caller attaches it.
            DataSave(((IAddressWithCustomProvince)addr));
            return addr;
        }

        /// <summary>
        /// Set-only. Read-only disables every link, and leaving read-only restores the link states
        /// chosen by SetCopySources.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                // The base fields change state first. The links then follow: read-only disables
                // all three, and editable restores the flags from SetCopySources, which are all
                // true if it was never called.
                base.ReadOnly = value;
                if (value == true)
                {
                    lnkLegal.Enabled = false;
                    lnkFact.Enabled = false;
                    lnkPost.Enabled = false;
                }
                else
                {
                    lnkLegal.Enabled = fViewLegal;
                    lnkFact.Enabled = fViewFact;
                    lnkPost.Enabled = fViewPost;
                }
            }
        }

    }
}
