/*
 * Holds one answer option of a vote result as four string properties, the vote count and the
 * claims sum included. Nothing is parsed or checked, so callers must format the numbers before
 * setting them.
 */
using System;

namespace GALRIRIX.GARTARO.Model.Assembly
{
    public class VoteResult
    {
        private string _НазваниеВарианта;
        private string _ЗначениеОтвета;
        private string _КоличествоГолосов;
        private string _ТребованияСумма;

        public String НазваниеВарианта
        {
            get { return _НазваниеВарианта; }
            set { _НазваниеВарианта = value; }
        }

        public String ЗначениеОтвета
        {
            get { return _ЗначениеОтвета; }
            set { _ЗначениеОтвета = value; }
        }

        public String КоличествоГолосов
        {
            get { return _КоличествоГолосов; }
            set { _КоличествоГолосов = value; }
        }

        public String ТребованияСумма
        {
            get { return _ТребованияСумма; }
            set { _ТребованияСумма = value; }
        }

    }
}
