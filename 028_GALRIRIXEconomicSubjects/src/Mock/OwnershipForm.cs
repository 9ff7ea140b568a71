/*
 * Immutable pair of an OKFS code and a name, set once in the constructor and exposed read-only.
 */
using System;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// OwnershipFormMock.
	/// </summary>
  public class OwnershipForm: IOwnershipForm
  {
    private string _OKFS;
    private string _Name;

    #region / Реализация IOwnershipForm /

    public string OKFS
    {
      get{ return _OKFS; }
    }

    public string Name
    {
      get{ return _Name; }
    }
    #endregion

    #region / Реализация Object /
    public OwnershipForm( string _OKFS, string _Name) 
    {
      this._OKFS = _OKFS;
      this._Name = _Name;
    }
    #endregion

  }
}
