using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Common.Controls
{
	/// <summary>
	/// One settings page. It holds a control, a tree node, an optional list of child pages and a
	/// loaded flag that gates validation and saving.
	/// </summary>
	public class PageBase
	{
		public PageBase()
		{}

		#region Properties

		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				_description = value;
			}
		}

		public TreeNode Node
		{
			get
			{
				return _node;
			}
			set
			{
				_node = value;
			}
		}

		public System.Collections.IList Pages
		{
			get
			{
				return _pages;
			}
		}

		public System.Windows.Forms.Control PageControl
		{
			get
			{
				return _pageControl;
			}
		}

		public bool IsLoaded
		{
			get 
			{
				return _isLoaded;
			}	
			set 
			{
				_isLoaded = value;
			}
		}
		/// <summary>
		/// Null when the page control does not implement IValidateable, and then validation is
		/// skipped for this page.
		/// </summary>
		protected IValidateable PageControlValidateable
		{
			get
			{
				return PageControl as IValidateable;
			}
		}
		#endregion

		#region Methods

		public virtual void OnSelect()
		{
		}

		/// <summary>
		/// Initializes the validation of the page control if it implements IValidateable, and of each child page.
		/// </summary>
		/// <param name="handler">Event to trigger</param>
		public virtual void InitializeValidation(EventHandler handler)
		{
			if(PageControlValidateable != null)
			{
				PageControlValidateable.InitializeValidation(handler);
			}
			if(_pages != null)
			{
				foreach(PageBase page in _pages)
				{
					page.InitializeValidation(handler);
				}
			}
		}

		/// <summary>
		/// Data load only for this page.
		/// </summary>
		public virtual void DataLoad()
		{
		}

		/// <summary>
		/// Save only for this page.
		/// </summary>
		protected virtual void Save()
		{
		}

		/// <summary>
		/// Calls validate methods for contained controls.
		/// </summary>
		protected virtual void Validate(ValidationContext m_Validator)
		{
			if(PageControlValidateable != null)
			{
				PageControlValidateable.ValidateControls(m_Validator);
			}
		}

		/// <summary>
		/// Calls validate methods for contained controls
		/// </summary>
		public void ValidateControls(ValidationContext m_Validator)
		{
			if(_isLoaded)
			{
				Validate(m_Validator);
			}

			if(_pages != null)
			{
				foreach(PageBase page in _pages)
				{
					page.ValidateControls(m_Validator);
				}
			}
		}

		/// <summary>
		/// Save for all pages on this page and each child page.
		/// </summary>
		public void DataSave()
		{
			// Need check because page may not have been loaded.
			if(_isLoaded) {
				Save();
			}
        
			if(_pages != null)
			{
				foreach(PageBase p in _pages)
				{
					p.DataSave();
				}
			}
		}

		/// <summary>
		/// Add page for the current page
		/// </summary>
		/// <param name="page">The child page.</param>
		protected void AddPage(PageBase page)
		{
			// The child list is created on first add. Until then Pages stays null, and callers
			// test for that.
			if(_pages == null) 
			{
				_pages = new ArrayList();
			}

			_pages.Add(page);
		}

		/// <summary>
		/// Gets the Page at by it's string description.
		/// </summary>
		/// <param name="description">The page description defined by a string.</param>
		/// <returns>The page identified by the string, or null.</returns>
		public PageBase PageByDescription(string description)
		{
			if(_pages == null) return null;

			foreach(PageBase page in _pages)
			{
				if(page.Description == description)
				{
					return page;
				}
			}
			return null;
		}

		#endregion

		#region Variables
		protected System.Windows.Forms.Control _pageControl;
		protected bool _isLoaded;
		protected System.Collections.IList _pages;
		protected string _description = "";
		protected TreeNode _node;
		#endregion

	}
}
