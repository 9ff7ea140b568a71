/*
 * User control listing the contacts of an IContacted in an Xceed grid. Each contact is wrapped in
 * an adapter whose Type and Text properties feed the columns of those names. Bind stores the owner
 * and the list of contact types and builds the grid. The add, change and delete links, and a
 * double-click on a cell, open the Properties dialog or delete an entry, then rebuild the grid and
 * reselect a row by index. Bind has to run before any of these handlers, since they use the stored
 * fields.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;

namespace GALRIRIX.Economic.Subjects.UI.Contacts
{
	/// <summary>
	/// Summary description for List.
	/// </summary>
	public class List : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.LinkLabel lnkContactDelete;
		private System.Windows.Forms.LinkLabel lnkContactAdd;
		private DataRow gridContactDataRow1;
		private Xceed.Grid.GridControl gridContact;
		private ColumnManagerRow gridContactColumnManagerRow1;
		private System.Windows.Forms.LinkLabel linkContactChange;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		public List()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Both fields are set only by Bind and are read by every edit handler.
		/// </summary>
		private IContacted contacted;
		private System.Collections.IEnumerable contactTypes;
		public void Bind(IContacted c, System.Collections.IEnumerable types){
			contacted = c;
			contactTypes = types;
			BindGrid();
		}
		
		/// <summary>
		/// Finds the column by field name or creates it. The setup callback runs only when the
		/// title still differs, so on rebinds where the column already carries this title, position
		/// and width are not reapplied.
		/// </summary>
		private void SetupColumn(string FieldName, string Title, OnSetupColumn onSetup){
			ColumnList cl = gridContact.Columns;
			int ind = cl.IndexOf(FieldName);
			Column column;
			if (ind != -1){
				column = cl[ind];
			} else{
				column = new	Column(FieldName);
				cl.Add(column);
			}
			if (column.Title != Title){
				column.Title = Title;
				onSetup(column);
			}

		}
	
		private void Setup_TypeColumn(Column col){
			col.VisibleIndex = 0;
			// The Type column gets a fixed 150; SetupColumnsWidth gives the rest of the grid width
			// to Text.
			col.Width = 150;
		}

		private void Setup_TextColumn(Column col){
			col.VisibleIndex = 1;
		}


		private void SetupColumns(){
			SetupColumn("Type","Тип",new OnSetupColumn(this.Setup_TypeColumn));
			SetupColumn("Text","Значение",new OnSetupColumn(this.Setup_TextColumn));
		}
		/// <summary>
		/// Builds a new list on each call, so every rebind sees the current contents of
		/// contacted.Contacts.
		/// </summary>
		private System.Collections.IList GetData(){
			System.Collections.ArrayList list = new System.Collections.ArrayList();
			foreach(IContactInfo ci in contacted.Contacts){
				list.Add(new ContactInfoAdapter(ci));
			}
			return list;
		}
		private void BindGrid(){
			// All column and data-source changes between BeginInit and EndInit are applied as one
			// batch.
			gridContact.BeginInit(); {
				if (gridContact.DataRows.Count == 0 ){
					gridContact.Columns.Clear();
				}
				System.Collections.IList dataSource = GetData();
				gridContact.DataSource = dataSource;
				// An empty source drops its columns; SetupColumns below re-adds Type and Text, so
				// the headers still show.
				if (dataSource.Count == 0){
					gridContact.Columns.Clear();
				}
				// Double-click handlers are attached to the template cells on every rebind; an
				// earlier one is removed first so each cell keeps a single handler.
				foreach(DataCell cell in gridContact.DataRowTemplate.Cells){
					cell.DoubleClick-=new EventHandler(RowDoubleClick);
					cell.DoubleClick+=new EventHandler(RowDoubleClick);
				}
				SetupColumns();
				SetupColumnsWidth();
			} 
			gridContact.EndInit();
		}
		private void SetupColumnsWidth(){
			ColumnList cl = gridContact.Columns;
			if (cl.Count != 0){
				int cw = this.gridContact.Width;
				// Both columns exist whenever the list is nonempty, because SetupColumns runs
				// after each rebind.
				Column c = cl[cl.IndexOf("Type")];
				Column t = cl[cl.IndexOf("Text")];
				// Example: grid width 400, Type 150, row selector 20 gives 400 - 150 - 20 - 23 =
				// 207 for Text.
				int rest = cw - c.Width - gridContact.RowSelectorPane.Width - 23;
				// When rest is zero or less, Text keeps its current width.
				if (rest >0) t.Width = rest;
			}
		}

		private void RowDoubleClick(object sender, EventArgs e)
		{
			OnContactChange();
		}

		/// <summary>
		/// Maps the current row to its adapter by row index and edits that contact in the dialog.
		/// On OK it saves and rebinds the grid. It then reselects the row at the same index,
		/// whether or not the dialog was accepted.
		/// </summary>
		private void OnContactChange(){
			DataRow r = (DataRow)this.gridContact.CurrentRow;
			if (r != null){
				int rowIndex = r.Index;
				// Relies on a data row's Index matching its position in the bound list.
				ContactInfoAdapter ciAdapter = (ContactInfoAdapter)((IList)gridContact.DataSource)[rowIndex];
				GALRIRIX.Economic.Subjects.UI.Contact.Properties p = new GALRIRIX.Economic.Subjects.UI.Contact.Properties();
				p.DataLoad(ciAdapter.ContactInfo,contactTypes);
				if (p.ShowDialog(this) == DialogResult.OK){
					p.DataSave(ciAdapter.ContactInfo,contactTypes);
					BindGrid();
				}
				gridContact.SelectedRows.Remove(gridContact.CurrentRow);
				// Rebinding creates new row objects, so the selection is restored by index, not by
				// the old row.
				Xceed.Grid.Row newRow = gridContact.DataRows[rowIndex];
				gridContact.CurrentRow = newRow;
				gridContact.SelectedRows.Add(newRow);
			}

		}
		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.linkContactChange = new System.Windows.Forms.LinkLabel();
			this.gridContact = new Xceed.Grid.GridControl();
			this.gridContactDataRow1 = new Xceed.Grid.DataRow();
			this.gridContactColumnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
			this.lnkContactAdd = new System.Windows.Forms.LinkLabel();
			this.lnkContactDelete = new System.Windows.Forms.LinkLabel();
			((System.ComponentModel.ISupportInitialize)(this.gridContact)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridContactDataRow1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridContactColumnManagerRow1)).BeginInit();
			this.SuspendLayout();
			// 
			// linkContactChange
			// 
			this.linkContactChange.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.linkContactChange.Location = new System.Drawing.Point(72, 136);
			this.linkContactChange.Name = "linkContactChange";
			this.linkContactChange.Size = new System.Drawing.Size(60, 17);
			this.linkContactChange.TabIndex = 37;
			this.linkContactChange.TabStop = true;
			this.linkContactChange.Text = "Изменить";
			this.linkContactChange.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkContactChange_LinkClicked);
			// 
			// gridContact
			// 
			this.gridContact.AllowCellNavigation = false;
			this.gridContact.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.gridContact.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.gridContact.DataRowTemplate = this.gridContactDataRow1;
			this.gridContact.FixedHeaderRows.Add(this.gridContactColumnManagerRow1);
			this.gridContact.GridLineColor = System.Drawing.Color.Transparent;
			this.gridContact.Location = new System.Drawing.Point(4, 4);
			this.gridContact.Name = "gridContact";
			this.gridContact.ReadOnly = true;
			this.gridContact.ShowUnlinkedColumns = true;
			this.gridContact.Size = new System.Drawing.Size(196, 128);
			this.gridContact.TabIndex = 36;
			this.gridContact.Resize += new System.EventHandler(this.Grid_Resize);
			// 
			// lnkContactAdd
			// 
			this.lnkContactAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkContactAdd.Location = new System.Drawing.Point(8, 136);
			this.lnkContactAdd.Name = "lnkContactAdd";
			this.lnkContactAdd.Size = new System.Drawing.Size(60, 17);
			this.lnkContactAdd.TabIndex = 35;
			this.lnkContactAdd.TabStop = true;
			this.lnkContactAdd.Text = "Добавить";
			this.lnkContactAdd.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkContactAdd_LinkClicked);
			// 
			// lnkContactDelete
			// 
			this.lnkContactDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkContactDelete.Location = new System.Drawing.Point(152, 136);
			this.lnkContactDelete.Name = "lnkContactDelete";
			this.lnkContactDelete.Size = new System.Drawing.Size(48, 17);
			this.lnkContactDelete.TabIndex = 34;
			this.lnkContactDelete.TabStop = true;
			this.lnkContactDelete.Text = "Удалить";
			this.lnkContactDelete.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkContactDelete_LinkClicked);
			// 
			// List
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(204, 160);
			this.Controls.Add(this.linkContactChange);
			this.Controls.Add(this.gridContact);
			this.Controls.Add(this.lnkContactAdd);
			this.Controls.Add(this.lnkContactDelete);
			this.Name = "List";
			this.Size = new System.Drawing.Size(204, 160);
			((System.ComponentModel.ISupportInitialize)(this.gridContact)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridContactDataRow1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridContactColumnManagerRow1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void Grid_Resize(object sender, System.EventArgs e)
		{
			SetupColumnsWidth();
		}

		private delegate void OnSetupColumn(Column col);
		
		/// <summary>
		/// Exposes the contact's type name and text as properties, named to match the grid columns
		/// Type and Text.
		/// </summary>
		private class ContactInfoAdapter{
			internal IContactInfo ContactInfo;
			internal ContactInfoAdapter(IContactInfo ci){
				ContactInfo = ci;
			}
			public string Type{
				get{return ContactInfo.ContactType.Name;}
			}
			public string Text{
				get{return ContactInfo.text;}
			}
		}

		/// <summary>
		/// Deletes the current contact through its own Delete method and rebinds. It then selects
		/// the row now at the same index, or the one before it if the last row was removed.
		/// Example: with 3 rows, deleting index 2 leaves 2 rows and selects index 1.
		/// </summary>
		private void lnkContactDelete_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			DataRow r = (DataRow)this.gridContact.CurrentRow;
			if (r != null){
				int rowIndex = r.Index;
				ContactInfoAdapter ciAdapter = (ContactInfoAdapter)((IList)gridContact.DataSource)[rowIndex];
				ciAdapter.ContactInfo.Delete();
				BindGrid();
				// With no rows left, nothing is selected.
				if (gridContact.DataRows.Count != 0){
					if (rowIndex >= gridContact.DataRows.Count) rowIndex--;
					gridContact.SelectedRows.Remove(gridContact.CurrentRow);
					Xceed.Grid.Row newRow = gridContact.DataRows[rowIndex];
					gridContact.CurrentRow = newRow;
					gridContact.SelectedRows.Add(newRow);
				}
			}

		}

		/// <summary>
		/// Opens an empty dialog; a new entry is created only on OK and only when a type is
		/// resolved.
		/// </summary>
		private void lnkContactAdd_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			GALRIRIX.Economic.Subjects.UI.Contact.Properties p = new GALRIRIX.Economic.Subjects.UI.Contact.Properties();
			p.StartNewContactInfo(contactTypes);
			if (p.ShowDialog(this) == DialogResult.OK){
				IContactType ct = p.GetContactType(contactTypes);
				if (ct!=null){
					// The entry is created with its type first; DataSave then fills the text and
					// note, and sets the type again.
					IContactInfo ci = contacted.AddContactInfo(ct);
					p.DataSave(ci,this.contactTypes);
					BindGrid();
					gridContact.SelectedRows.Remove(gridContact.CurrentRow);
					// Selects the last row, on the assumption that the new contact is listed last.
					Xceed.Grid.Row newRow = gridContact.DataRows[gridContact.DataRows.Count - 1];
					gridContact.CurrentRow = newRow;
					gridContact.SelectedRows.Add(newRow);

				}
			}

		}

		private void linkContactChange_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			OnContactChange();
		}

	}
}
