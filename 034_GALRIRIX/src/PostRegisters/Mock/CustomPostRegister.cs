/*
 * Holds a name, a note and a file name as plain fields behind ICustomPostRegister properties; the
 * two-argument constructor sets the name and file name and leaves the note null.
 */
namespace GALRIRIX.PostRegisters.Mock
{
	public class CustomPostRegister : ICustomPostRegister
	{
		public string m_Name;
		public string m_Note;
		public string m_FileName;
		#region ICustomPostRegister Members

		public string Name{get { return m_Name; } set { m_Name = value; }}
		public string Note{get { return m_Note; } set { m_Note = value; }}
		public string FileName{get { return m_FileName; } set { m_FileName = value; }}
		#endregion

		public CustomPostRegister()
		{

		}

		public CustomPostRegister(string name, string filename)
		{
			m_Name = name;
			m_FileName = filename;
		}
	}
}
