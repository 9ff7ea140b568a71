/*
 * Shows the bank accounts of one owner in a read-only Xceed grid and lets the user delete an
 * account or mark one as main. DataLoad must run first: it stores the owner and two other objects
 * in fields, picks a default main account and calls UpdateGrid. UpdateGrid wraps each account in a
 * GridEMBankAccount row object, binds that list as the grid's data source, then titles, orders and
 * sizes the three columns. The link handlers read the current row, change the owner through the
 * stored field, rebuild the grid and reselect a row by index. The Bank column takes whatever width
 * the other columns leave, recomputed after each rebuild and on each grid resize.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.UI;
using GALRIRIX.Common.UI.Helpers;
using Xceed.Grid;

namespace GALRIRIX.Economic.Subjects.UI.Bank
{
	#region class BankAccountList - Список банковских счетов

	/// <summary>
	/// Summary description for BankAccountList.
	/// </summary>
	public class BankAccountList : UserControl
	{
		#region Controls

		private System.Windows.Forms.LinkLabel linkBankAccountChange;
		private System.Windows.Forms.LinkLabel linkBankAccountDoMain;
		private System.Windows.Forms.LinkLabel linkBankAccountAdd;
		private System.Windows.Forms.LinkLabel linkBankAccountDelete;
		private GridControl gridBankAccount;
		private DataRow dataRow1;
		private ColumnManagerRow columnManagerRow1;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#endregion

		#region constructor

		public BankAccountList()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		#endregion

		#region dispose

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

		#endregion

		#region public members

		/// <summary>
		/// Must be called before any link is clicked, because the handlers and GetBankAccountList
		/// read the owner stored here.
		/// </summary>
		public void DataLoad( IBankAccounted accounted, IBankHome home, ISubject em )
		{
			this.accounted = accounted;
			this.home = home;
			this.em = em;
			IList bankAccounts = accounted.BankAccounts;

			// Guarantees a main account whenever any account exists: with three accounts and no
			// main, the first in the list becomes main; with no accounts the main stays null.
			if( accounted.MainBankAccount == null && bankAccounts.Count > 0 )
			{
				accounted.MainBankAccount = (IBankAccount)bankAccounts[0];
			}

			UpdateGrid();
		}

		public void DataSave()
		{
		}

		#endregion

		#region protected & private members

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.linkBankAccountChange = new System.Windows.Forms.LinkLabel();
            this.linkBankAccountDoMain = new System.Windows.Forms.LinkLabel();
            this.linkBankAccountAdd = new System.Windows.Forms.LinkLabel();
            this.linkBankAccountDelete = new System.Windows.Forms.LinkLabel();
            this.gridBankAccount = new Xceed.Grid.GridControl();
            this.dataRow1 = new Xceed.Grid.DataRow();
            this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
            ((System.ComponentModel.ISupportInitialize)(this.gridBankAccount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
            this.SuspendLayout();
            // 
            // linkBankAccountChange
            // 
            this.linkBankAccountChange.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.linkBankAccountChange.Location = new System.Drawing.Point(228, 148);
            this.linkBankAccountChange.Name = "linkBankAccountChange";
            this.linkBankAccountChange.Size = new System.Drawing.Size(84, 17);
            this.linkBankAccountChange.TabIndex = 34;
            this.linkBankAccountChange.TabStop = true;
            this.linkBankAccountChange.Text = "Изменить";
            this.linkBankAccountChange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkBankAccountChange.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkBankAccountChange_LinkClicked);
            // 
            // linkBankAccountDoMain
            // 
            this.linkBankAccountDoMain.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))));
            this.linkBankAccountDoMain.Location = new System.Drawing.Point(4, 148);
            this.linkBankAccountDoMain.Name = "linkBankAccountDoMain";
            this.linkBankAccountDoMain.Size = new System.Drawing.Size(132, 17);
            this.linkBankAccountDoMain.TabIndex = 33;
            this.linkBankAccountDoMain.TabStop = true;
            this.linkBankAccountDoMain.Text = "Сделать основным";
            this.linkBankAccountDoMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkBankAccountDoMain.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkBankAccountDoMain_LinkClicked);
            // 
            // linkBankAccountAdd
            // 
            this.linkBankAccountAdd.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.linkBankAccountAdd.Location = new System.Drawing.Point(140, 148);
            this.linkBankAccountAdd.Name = "linkBankAccountAdd";
            this.linkBankAccountAdd.Size = new System.Drawing.Size(84, 17);
            this.linkBankAccountAdd.TabIndex = 32;
            this.linkBankAccountAdd.TabStop = true;
            this.linkBankAccountAdd.Text = "Добавить";
            this.linkBankAccountAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkBankAccountAdd.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkBankAccountAdd_LinkClicked);
            // 
            // linkBankAccountDelete
            // 
            this.linkBankAccountDelete.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))));
            this.linkBankAccountDelete.Location = new System.Drawing.Point(316, 148);
            this.linkBankAccountDelete.Name = "linkBankAccountDelete";
            this.linkBankAccountDelete.Size = new System.Drawing.Size(48, 17);
            this.linkBankAccountDelete.TabIndex = 31;
            this.linkBankAccountDelete.TabStop = true;
            this.linkBankAccountDelete.Text = "Удалить";
            this.linkBankAccountDelete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.linkBankAccountDelete.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkBankAccountDelete_LinkClicked);
            // 
            // gridBankAccount
            // 
            this.gridBankAccount.AllowCellNavigation = false;
            this.gridBankAccount.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridBankAccount.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.gridBankAccount.DataRowTemplate = this.dataRow1;
            this.gridBankAccount.FixedHeaderRows.Add(this.columnManagerRow1);
            this.gridBankAccount.GridLineColor = System.Drawing.Color.Transparent;
            this.gridBankAccount.Location = new System.Drawing.Point(4, 4);
            this.gridBankAccount.Name = "gridBankAccount";
            this.gridBankAccount.ReadOnly = true;
            this.gridBankAccount.Size = new System.Drawing.Size(360, 140);
            this.gridBankAccount.TabIndex = 30;
            this.gridBankAccount.Resize += new System.EventHandler(this.gridBankAccount_Resize);
            // 
            // BankAccountList
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(368, 172);
            this.Controls.Add(this.linkBankAccountChange);
            this.Controls.Add(this.linkBankAccountDoMain);
            this.Controls.Add(this.linkBankAccountAdd);
            this.Controls.Add(this.linkBankAccountDelete);
            this.Controls.Add(this.gridBankAccount);
            this.Name = "BankAccountList";
            this.Size = new System.Drawing.Size(368, 172);
            ((System.ComponentModel.ISupportInitialize)(this.gridBankAccount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
            this.ResumeLayout(false);

		}

		#endregion

		#region Event Handlers

		private void cell_DoubleClick(object sender, System.EventArgs e)
		{
			ChangeCurrentBankAccount();
		}

		#endregion

		#region datasource

		/// <summary>
		/// Row object bound to the grid; its public properties RS, Bank and MainAccount carry the
		/// names that EnsureColumn and SetLimitRightByBankWidth use to look columns up.
		/// </summary>
		private class GridEMBankAccount
		{
			/// <summary>
			/// The wrapped account, read back by the delete and make-main handlers.
			/// </summary>
			internal IBankAccount bankAccount;
			/// <summary>
			/// Either empty or the main-account marker text, filled in by GetBankAccountList.
			/// </summary>
			internal string MainAccountValue = "";

			internal GridEMBankAccount( IBankAccount ba )
			{
				bankAccount = ba;
			}

			public string RS
			{
				get
				{
					return bankAccount.RS;
				}
			}

			public string Bank 
			{
				get
				{
					return SubjectUtil.NameForList( bankAccount.Bank );
				}
			}

			public string MainAccount 
			{
				get
				{
					return MainAccountValue;
				}
			}
		}

		/// <summary>
		/// Builds one row object per account, in the owner's list order; the handlers rely on this
		/// order when they index the data source list by grid row index.
		/// </summary>
		private IList GetBankAccountList()
		{
			ArrayList gems = new ArrayList();
			GridEMBankAccount gem;

			foreach( IBankAccount ba in accounted.BankAccounts )
			{
				gem = new GridEMBankAccount( ba );
				// Compares references through object, so only the very instance stored as the
				// owner's main account gets the marker.
				gem.MainAccountValue = (object)accounted.MainBankAccount != (object)ba ? "" : "основной";
				gems.Add( gem );
			}
			return gems;
		}

		#endregion

		#region column helpers

		#region special inits

		private delegate void InitColumn( Column col );

		private void InitMainAccount( Column col )
		{
			col.VisibleIndex = 0;
			col.Width = 65;
		}

		private void InitBank( Column col )
		{
			col.VisibleIndex = 1;
		}

		private void InitRS( Column col )
		{
			col.VisibleIndex = 2;
			col.Width = 135;
		}

		#endregion
		
		/// <summary>
		/// Looks a column up by field name and adds it when absent. The title and the init delegate
		/// are applied only when the title differs, so on later rebuilds an already titled column
		/// keeps its visible index and any width set since, such as the one
		/// SetLimitRightByBankWidth gives the Bank column.
		/// </summary>
		private void EnsureColumn( string FieldName, string Title, InitColumn ic )
		{
			Xceed.Grid.Collections.ColumnList lc = gridBankAccount.Columns;
			int index = lc.IndexOf( FieldName );
			Column col;
			if( index != -1 )
			{
				col = lc[index];
			}
			else
			{
				col = new Column( FieldName);
				lc.Add( col );
			}
			if( col.Title != Title )
			{
				col.Title = Title;
				ic( col );
			}
		}

        /// <summary>
        /// Call order does not decide the layout: the init delegates put MainAccount at visible
        /// index 0, Bank at 1 and RS at 2.
        /// </summary>
        private void InitGridColumns()
        {
			EnsureColumn( "Bank", "Банк", new InitColumn( InitBank ) );
			EnsureColumn( "RS", "Расчётный счёт", new InitColumn( InitRS ) );
			EnsureColumn( "MainAccount", "Основной?", new InitColumn( InitMainAccount ) );
        }


		/// <summary>
		/// BeginInit and EndInit bracket the whole rebuild, so the grid applies all changes
		/// together.
		/// </summary>
		private void UpdateGrid()
        {
			gridBankAccount.BeginInit();
            
            // When the grid showed no rows, its old columns are dropped before the new data source
            // is bound.
            if (gridBankAccount.DataRows.Count == 0)
 				gridBankAccount.Columns.Clear();

            IList gems = GetBankAccountList();

			gridBankAccount.DataSource = gems;
			// With no accounts the columns are cleared here and then recreated by InitGridColumns
			// below, so the empty grid still shows the three titled headers with their initial
			// widths.
			if( gems.Count == 0 )
			{
				gridBankAccount.Columns.Clear();
			}

			foreach( DataCell c in gridBankAccount.DataRowTemplate.Cells )
			{
				// Removing before adding keeps one subscription per template cell however often
				// the grid is rebuilt, so a double click calls the handler once.
				c.DoubleClick -= new System.EventHandler(cell_DoubleClick);
				c.DoubleClick += new System.EventHandler(cell_DoubleClick);
			}

            GridHelper.SetXceedColumnWidth(gridBankAccount, 1, 2);
			InitGridColumns();
			// Runs after InitGridColumns so it sees the widths set by the init delegates.
			this.SetLimitRightByBankWidth();
			gridBankAccount.EndInit();
		}

		#endregion

		#endregion

		#region Helper Methods

		#region BankAccount selection handling

		private void ChangeCurrentBankAccount()
		{
			DataRow row = (DataRow)gridBankAccount.CurrentRow;
		}

		private void linkBankAccountChange_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			ChangeCurrentBankAccount();
		}

		private void linkBankAccountAdd_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
		}

		/// <summary>
		/// Deletes the account in the current row; nothing happens when no row is current.
		/// </summary>
		private void linkBankAccountDelete_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			DataRow row = (DataRow)gridBankAccount.CurrentRow;
			if( row != null )
			{
				int index = row.Index;
				GridEMBankAccount gem = (GridEMBankAccount)((System.Collections.IList)gridBankAccount.DataSource)[index];
				IBankAccount ba = gem.bankAccount;

				// The main reference is cleared before deletion and no new main is chosen here, so
				// the owner has no main account until the user marks one or DataLoad runs again.
				if( accounted.MainBankAccount == ba )
				{
					accounted.MainBankAccount = null;
				}
				ba.Delete();

				UpdateGrid();
				if (gridBankAccount.DataRows.Count != 0)
				{
					// Keeps the selection at the same position, stepping back when the last row
					// was deleted: with three rows and index 2 deleted, two rows remain and index
					// becomes 1.
					if (index >= gridBankAccount.DataRows.Count)
						index--;
					((Xceed.Grid.Collections.RowList)gridBankAccount.SelectedRows).Remove(gridBankAccount.CurrentRow);
					Row newCurRow = ((Xceed.Grid.Collections.ReadOnlyDataRowList)gridBankAccount.DataRows)[index];
					gridBankAccount.CurrentRow = newCurRow;
					((Xceed.Grid.Collections.RowList)gridBankAccount.SelectedRows).Add(newCurRow);
				}
			}
		}

		/// <summary>
		/// Marks the current row's account as main and rebuilds; the row count does not change, so
		/// the same index is still valid for reselecting the row.
		/// </summary>
		private void linkBankAccountDoMain_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			DataRow row = (DataRow)gridBankAccount.CurrentRow;
			if( row != null )
			{
				int index = row.Index;
				GridEMBankAccount gem = (GridEMBankAccount)((System.Collections.IList)gridBankAccount.DataSource)[index];
				IBankAccount ba = gem.bankAccount;

				accounted.MainBankAccount = ba;
				UpdateGrid();

				((Xceed.Grid.Collections.RowList)gridBankAccount.SelectedRows).Remove(gridBankAccount.CurrentRow);
				Row newCurRow = ((Xceed.Grid.Collections.ReadOnlyDataRowList)gridBankAccount.DataRows)[index];
				gridBankAccount.CurrentRow = newCurRow;
				((Xceed.Grid.Collections.RowList)gridBankAccount.SelectedRows).Add(newCurRow);
			}
		}

		/// <summary>
		/// Gives the Bank column the width left by the other two columns, the row selector pane and
		/// a fixed 23 pixels.
		/// </summary>
		private void SetLimitRightByBankWidth()
		{
			int gridWidth = gridBankAccount.Width;
			Xceed.Grid.Collections.ColumnList lc = gridBankAccount.Columns;
			// Returns when any of the three columns is missing.
			if( lc.IndexOf( "MainAccount" ) == -1 || lc.IndexOf( "Bank" ) == -1 || lc.IndexOf( "RS" ) == -1 )
			{
				return;
			}
			Column mainAccountColumn = lc[lc.IndexOf( "MainAccount" )];
			Column bankColumn = lc[lc.IndexOf( "Bank" )];
			Column rsColumn = lc[lc.IndexOf( "RS" )];

			// For example, a grid 360 wide with MainAccount 65, RS 135 and a 20-pixel row selector
			// pane gives 360 - 65 - 135 - 20 - 23 = 117; a zero or negative result leaves the Bank
			// width unchanged.
			int bankWidth = gridWidth - mainAccountColumn.Width - rsColumn.Width - gridBankAccount.RowSelectorPane.Width - 23;
			if( bankWidth > 0 )
			{
				bankColumn.Width = bankWidth;
			}
		}

		#endregion

		#endregion

		/// <summary>
		/// Set only by DataLoad.
		/// </summary>
		private IBankAccounted accounted;
		private IBankHome home;
		private ISubject em;

		/// <summary>
		/// Keeps the Bank column filling the width as the anchored grid grows or shrinks.
		/// </summary>
		private void gridBankAccount_Resize(object sender, System.EventArgs e)
		{
			this.SetLimitRightByBankWidth();
		}
	}

	#endregion
}
