/*
 * Immutable pair of an OKOPF code and a name, both fixed by the constructor and exposed read-only.
 */
using System;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// OrganizationalFormMock.
	/// </summary>
  public class OrganizationalForm: IOrganizationalForm
  {
    private string _OKOPF;
    private string _Name;

    #region / Реализация IOrganizationalForm /

    public string OKOPF
    {
      get{ return _OKOPF; }
    }

    public string Name
    {
      get{ return _Name; }
    }
    #endregion

    #region / Реализация Object /
    public OrganizationalForm( string _OKOPF, string _Name ) 
    {
      // The parameters share the field names, so this. is needed to assign the fields and not the
      // parameters themselves.
      this._OKOPF = _OKOPF;
      this._Name = _Name;
    }
    #endregion
  }
}
