using System;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Информация об ошибках со стороны пользовательского кода приложения встраевающего
	/// библиотеки для работы с контрагентами.
	/// </summary>
	public class PersonTypeCheck : IPersonTypeCheck
	{
		public PersonTypeCheck()
		{
		}

		public bool Error
		{
			get{ return _Error; }
		  set{  _Error=value; }  
		}
		private bool _Error=false;


    public string Type
    {
      get{ return _Type; }
      set{  _Type=value; }  
    }

    private string _Type;

	}
}
