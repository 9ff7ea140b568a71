/*
 * Shows a tree of page descriptions beside a content panel. Each page's control is docked into the
 * panel, hidden, and shown when its node is selected. Only top-level pages are kept in _pages,
 * keyed by Description; child pages are found through their parent's PageByDescription. The list
 * constructor hooks node selection and routes every page's value changes to a full revalidation.
 * It then loads the start page. Pages load on first display, and a single ValidationContext is
 * restarted on each revalidation, with Valid reporting its result.
 */
using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Common.Controls
{
	public class TreePagesBase : System.Windows.Forms.UserControl
	{
    protected ValidationContext m_Validator;
		protected System.Windows.Forms.Panel pnlTree;
		private System.Windows.Forms.TreeView treePages;
		protected System.Windows.Forms.Splitter splitter;
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Panel pnlContent;
		private System.ComponentModel.Container components = null;

		public TreePagesBase()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// The validator is created first because InitializeValidation and DataLoad both use it.
		/// The parameterless constructor leaves it null, which Valid treats as valid.
		/// </summary>
		public TreePagesBase(IList pages, int startPageIndex)
		{
			m_Validator = new ValidationContext();

			InitializeComponent();

      SettingNonDesignerEventHandler();
			InitializeValidation(pages);

			// Initialize page objects
			DataLoad(pages, startPageIndex);

		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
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
			this.pnlTree = new System.Windows.Forms.Panel();
			this.treePages = new System.Windows.Forms.TreeView();
			this.pnlMain = new System.Windows.Forms.Panel();
			this.pnlContent = new System.Windows.Forms.Panel();
			this.splitter = new System.Windows.Forms.Splitter();
			this.pnlTree.SuspendLayout();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlTree
			// 
			this.pnlTree.Controls.Add(this.treePages);
			this.pnlTree.Dock = System.Windows.Forms.DockStyle.Left;
			this.pnlTree.Location = new System.Drawing.Point(0, 0);
			this.pnlTree.Name = "pnlTree";
			this.pnlTree.Size = new System.Drawing.Size(106, 222);
			this.pnlTree.TabIndex = 0;
			// 
			// treePages
			// 
			this.treePages.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.treePages.ImageIndex = -1;
			this.treePages.ItemHeight = 20;
			this.treePages.Location = new System.Drawing.Point(4, 4);
			this.treePages.Name = "treePages";
			this.treePages.Scrollable = false;
			this.treePages.SelectedImageIndex = -1;
			this.treePages.ShowRootLines = false;
			this.treePages.Size = new System.Drawing.Size(100, 214);
			this.treePages.TabIndex = 4;
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.pnlContent);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(106, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(186, 222);
			this.pnlMain.TabIndex = 1;
			// 
			// pnlContent
			// 
			this.pnlContent.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnlContent.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pnlContent.Location = new System.Drawing.Point(2, 4);
			this.pnlContent.Name = "pnlContent";
			this.pnlContent.Size = new System.Drawing.Size(180, 214);
			this.pnlContent.TabIndex = 6;
			// 
			// splitter
			// 
			this.splitter.Location = new System.Drawing.Point(106, 0);
			this.splitter.Name = "splitter";
			this.splitter.Size = new System.Drawing.Size(3, 222);
			this.splitter.TabIndex = 2;
			this.splitter.TabStop = false;
			// 
			// TreePagesBase
			// 
			this.Controls.Add(this.splitter);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.pnlTree);
			this.Name = "TreePagesBase";
			this.Size = new System.Drawing.Size(292, 222);
			this.pnlTree.ResumeLayout(false);
			this.pnlMain.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public int WidthTree 
		{
			set
			{
				pnlTree.Width = value;
			}
		}

		public bool Valid
		{
			get
			{
				return m_Validator == null || m_Validator.Validated;
			}
		}

		public Hashtable Pages
		{
			get
			{
				return _pages;
			}
		}

		public Splitter Splitter 
		{
			get 
			{
				return splitter;
			}
		}

    private void SettingNonDesignerEventHandler()
    {
      treePages.AfterSelect += new TreeViewEventHandler(treePages_AfterSelect);
    }

    public virtual void Save()
    {
      // Top-level pages save only once loaded. Child pages are passed to DataSave, which checks
      // their own loaded flag.
      foreach(PageBase page1 in _pages.Values)
      {
        if(page1.IsLoaded) page1.DataSave();
        if(page1.Pages != null)
        {
          foreach(PageBase page2 in page1.Pages)
          {
            page2.DataSave();
          }
        }
      }
    }

		protected virtual void DataLoad(IList pages, int startPageIndex)
		{
			// An index at or past the end gives no current page, and LoadPage then does nothing.
			m_CurPage = startPageIndex < pages.Count ? (PageBase)pages[startPageIndex] : null;
			FindVisiblePages(pages);
			LoadPage(m_CurPage);

			// The validator is initialised after the first page has loaded, then a first
			// validation runs.
			m_Validator.Initialize();
			ValidateControls();
		}

		private PageBase m_CurPage;

		protected Hashtable _pages = new Hashtable();

		private void FindVisiblePages (IList pages)
		{
			foreach(PageBase page in pages)
			{
				// add page information to hashtable
				_pages.Add(page.Description, page);

				// add the node information to the tree view
				page.Node = treePages.Nodes.Add(page.Description);

				// Top-level descriptions must be distinct, because Hashtable.Add throws on a
				// duplicate key.
				AddPageInPagesList(page.PageControl);

				if(page.Pages != null)
				{
					foreach(PageBase page2 in page.Pages)
					{
						// add node element
						page2.Node = page.Node.Nodes.Add(page2.Description);

						// Add page to main pages to visualize
						AddPageInPagesList(page2.PageControl);
					}
				}
			}
			treePages.ExpandAll();
		}

		private void AddPageInPagesList(Control ctl)
		{
			// Each page control fills the content panel and stays hidden until its node is
			// selected.
			ctl.Location = new Point(0,0);
			ctl.Dock = DockStyle.Fill;
			ctl.Parent = pnlContent;
			pnlContent.Controls.Add(ctl);
			ctl.Visible = false;
		}

		public void SelectNode(PageBase page)
		{
			treePages.SelectedNode = page.Node;
		}

		private void LoadPage(PageBase page)
		{
			if(page != null)
			{
				if(!page.IsLoaded)
				{
					// The page is flagged loaded before DataLoad, so a reselect never loads it
					// twice.
					page.IsLoaded = true;
					page.DataLoad();
				}
				if(_pages != null)
				{
					HideCurrentPage(_pages.Values);
				}
        
				page.PageControl.Visible = true;
				ValidateControls();
			}
		}

		/// <summary>
		/// Searches depth-first, children before their parent, and hides only the first visible
		/// page control it finds. It returns true once one is hidden.
		/// </summary>
		private bool HideCurrentPage(ICollection pages)
		{
			foreach(PageBase page in pages) 
			{
				if(page.Pages != null)
				{
					if(HideCurrentPage(page.Pages))
					{
						return true;
					}
				}

				if(page.PageControl.Visible)
				{
					page.PageControl.Visible = false;
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Restarts the shared context and then asks every top-level page to validate. Each page
		/// validates itself only if loaded and then recurses into its children.
		/// </summary>
		private void ValidateControls()
		{
			m_Validator.StartValidation();
			foreach(PageBase page in _pages.Values)
			{
				page.ValidateControls(m_Validator);
			}
		}

		private void InitializeValidation(IList pages)
		{
			EventHandler eventHandler = new EventHandler(OnValueChanged);
			foreach(PageBase page in pages)
			{
				page.InitializeValidation(eventHandler);
			}
		}

		/// <summary>
		/// Any value change on any page revalidates all pages.
		/// </summary>
		private void OnValueChanged(object sender, EventArgs e)
		{
			ValidateControls();
		}

		private void treePages_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// A node's text is its page's description. Top-level nodes map straight to _pages; an
			// unknown root node reselects the first node. A child node "B" under "A" resolves to
			// _pages["A"].PageByDescription("B").
			if(_pages[e.Node.Text] != null )
			{
				LoadPage((PageBase)_pages[e.Node.Text]);
			}
			else if(e.Node.Parent == null)
			{
				treePages.SelectedNode = treePages.Nodes[0];
			}
			else 
			{
				LoadPage(((PageBase)_pages[e.Node.Parent.Text]).PageByDescription(e.Node.Text));
			}
		}
	}
}
