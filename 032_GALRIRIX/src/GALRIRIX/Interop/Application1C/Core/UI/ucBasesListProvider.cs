/*
 * User control offering a drop-down list of 1C bases that BasesListProvider supplies for a given
 * version. DataLoad stores the version, rebuilds the list from a new provider, and then selects
 * the entry whose BaseName matches. GetBaseName, GetConnectionString and IsEnoughData read the
 * selected entry, giving an empty string or false when nothing is selected. NeedLogIn decides
 * whether a login is needed, either from a cached user name or by a trial connection with the
 * selected connection string.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
	/// <summary>
	/// Summary description for ucBasesListProvider.
	/// </summary>
	public class ucBasesListProvider : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label label1Cconnect;
		private System.Windows.Forms.ComboBox cboxBases;
		private BasesListProvider m_BaseProvider;
		private Version m_AppVersion = Version.none;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ucBasesListProvider()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			Clear(Version.none);
		}
		public void Clear(Version version)
		{
			DataLoad(version,"");
		}
		public void DataLoad(Version version,string BaseName)
		{
			m_AppVersion = version;
			SetSupportedVersion(version);
			SetBaseByName(BaseName);
		}

		/// <summary>
		/// Scans every base, so when several share the name the last one is selected. With no match
		/// the selection stays null, because SetSupportedVersion has just cleared it.
		/// </summary>
		private void SetBaseByName(string baseName)
		{
			foreach(App1CBaseSettings bs in m_BaseProvider.BasesList)
			{
				if (bs.BaseName == baseName && cboxBases.Items.Contains(bs))
				{
					cboxBases.SelectedItem = bs;
				}
			}
		}

		/// <summary>
		/// Text, selection and items are cleared before the new provider is created, so no entry
		/// from an earlier version remains.
		/// </summary>
		private void SetSupportedVersion(Version app1CVersion)
		{
			cboxBases.Text = "";
			cboxBases.SelectedItem = null;
			cboxBases.Items.Clear();
			m_BaseProvider = new BasesListProvider( app1CVersion );
			foreach(App1CBaseSettings bs in m_BaseProvider.BasesList)
			{
				cboxBases.Items.Add(bs);
			}
		}

		public string GetBaseName()
		{
			if (cboxBases.SelectedItem != null)
			{
				return ((App1CBaseSettings) cboxBases.SelectedItem).BaseName;
			}
			return string.Empty;
		}

		public string GetConnectionString()
		{
			if (cboxBases.SelectedItem != null)
			{
				return ((App1CBaseSettings) cboxBases.SelectedItem).BaseString;
			}
			return string.Empty;
		}
		public bool IsEnoughData()
		{
			return (cboxBases.SelectedItem!= null);
		}

		//определяет необходимость идентификации пользователя
		public bool NeedLogIn(string CachedName)
		{
			bool retval = false;
			// A non-empty cached name means a login is needed without contacting the server; only
			// an empty name leads to the trial connection.
			if (CachedName.Length != 0)
			{
				retval = true;
			}
			else
			{
				retval = need_login();
			}
			return retval;
		}

		/// <summary>
		/// Every exception is caught. The result is true only when the inner exception message
		/// starts with one of the two server texts for a failed user identification or an external
		/// connection not allowed for that user. An Initialize that returns normally gives false,
		/// whatever it returns.
		/// </summary>
		private bool need_login()
		{
			bool retval = false;
			GALRIRIX.Interop.Application1C.Interfaces.IServer1C p1C = null;
			try
			{
				p1C = GetNewServerInterface();
				p1C.Initialize( GetConnectionString());
			}
			catch(System.Exception e)
			{
				if (e.InnerException != null)
				{
					if (e.InnerException.Message.StartsWith(@"Идентификация пользователя не выполнена")||
						e.InnerException.Message.StartsWith(@"Внешнее соединение не разрешено для указанного пользователя"))
					{
						retval = true;
					}
				}
			}
			finally
			{
				if (p1C != null)
				{
					p1C.Dispose();
					p1C=null;
				}
			}
			return retval;
		}
		
		/// <summary>
		/// Version.none and any unlisted value give null. need_login then fails on the null object
		/// with an exception that has no inner exception, so it returns false.
		/// </summary>
		private GALRIRIX.Interop.Application1C.Interfaces.IServer1C GetNewServerInterface()
		{
			switch(m_AppVersion)
			{
#pragma warning disable 612,618
				case Version.Platform77:
					return new GALRIRIX.Interop.Application1C.Objects.Server1C();
#pragma warning restore 612,618
				case Version.r1С80:
					return new GALRIRIX.Interop.Application1C.Objects.Server1C_8();
				case Version.r1С81:
					return new GALRIRIX.Interop.Application1C.Objects.Server1C_81();
				default:
					return null;
			}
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
			this.label1Cconnect = new System.Windows.Forms.Label();
			this.cboxBases = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// label1Cconnect
			// 
			this.label1Cconnect.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1Cconnect.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
			this.label1Cconnect.Location = new System.Drawing.Point(16, 4);
			this.label1Cconnect.Name = "l1Cconnect";
			this.label1Cconnect.Size = new System.Drawing.Size(192, 23);
			this.label1Cconnect.TabIndex = 7;
			this.label1Cconnect.Text = "Информационная база 1С:";
			// 
			// cboxBases
			// 
			this.cboxBases.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxBases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxBases.Location = new System.Drawing.Point(32, 24);
			this.cboxBases.Name = "cboxBases";
			this.cboxBases.Size = new System.Drawing.Size(466, 21);
			this.cboxBases.TabIndex = 8;
			// 
			// ucBasesListProvider
			// 
			this.Controls.Add(this.cboxBases);
			this.Controls.Add(this.label1Cconnect);
			this.Name = "ucBasesListProvider";
			this.Size = new System.Drawing.Size(600, 72);
			this.ResumeLayout(false);

		}
		#endregion
	}
} 
