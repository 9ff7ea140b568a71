/*
 * Mutable contact records for the mock subject model: ContactType is a named kind of contact, and
 * ContactInfo is one contact entry tied to the Subject it belongs to, which it can remove itself
 * from.
 */
using System;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// ContactType.
	/// </summary>
	public class ContactType: IContactType
	{
		private string _Name;

		public ContactType()
		{
			_Name = "";
		}

		public ContactType(string n)
		{
			_Name = n;
		}
		
		public string Name
		{
			get{ return _Name; }
			set{ _Name=value; }  
		}

	}

  public class ContactInfo: IContactInfo
  {
    #region / Реализация IContactInfo /

    public string text
    {
      get{ return _text; }
      set{  _text=value; }  
    }
    
    public string Note
    {
      get{ return _Note; }
      set{  _Note=value; }  
    }

    public IContactType ContactType
    {
      get{ return _ContactType; }
      set{  _ContactType=value; }  
    }

    public bool IsPublic
    {
      get{ return _IsPublic; }
      set{  _IsPublic=value; }  
    }


    #endregion

    #region / Реализация Object /
    public ContactInfo( Subject em ) 
    {
      _Subject = em;
    }
    #endregion
  
    

    public void Delete()
    {
      // The owning subject is fixed by the constructor; if it was null, this line throws.
      _Subject.ContactInfos.Remove(this);
    }

    internal Subject _Subject;
    private string _text = "";
    private string _Note = "";
    private IContactType _ContactType;
    private bool _IsPublic;
  }

}
