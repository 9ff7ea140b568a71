/*
 * Stores named wizard configuration values in a Hashtable, with Id, Name and Obj as shortcuts over
 * three fixed keys. Each key can be set only once: AddValue ignores a key that is already present,
 * and GetValue returns null for a missing key.
 */
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// "старенькая" структура - обертка для конфигурирования wizard-а
	/// </summary>
	public class UIParameter
	{
		public const string PARAM_ID			= "id";
		public const string PARAM_NAME			= "name";
		public const string PARAM_OBJECT		= "object";
	 
		protected System.Collections.Hashtable values;

		public object Id {
			get { return this.GetValue( UIParameter.PARAM_ID );	}
			set { this.AddValue( UIParameter.PARAM_ID, value ); }
		}

		public string Name {
			get { return this.GetValue( UIParameter.PARAM_NAME ) as string; }
			set { this.AddValue( UIParameter.PARAM_NAME, value ); }
		}

		public object Obj {
			get { return this.GetValue( UIParameter.PARAM_OBJECT );	}
			set { this.AddValue( UIParameter.PARAM_OBJECT, value ); }
		}

		public UIParameter( string name )
		{
			this.values = new Hashtable();
			this.Name = name;
		}

		public void AddValue( string key, object value )
		{
			// Writes are first-wins; e.g. after new UIParameter("a"), setting Name = "b" leaves
			// Name as "a".
			if( this.values.ContainsKey( key ) == false )
				this.values.Add( key, value );
		}

		public object GetValue( string key )
		{
			if( this.values.ContainsKey( key ) == true )
				return this.values[ key ];

			return null;
		}

		public override string ToString()
		{
			return this.Name;
		}
	}
}
