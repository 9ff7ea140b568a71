/*
 * Two cell parsers for organisation details: a job position and the document a head acts on. Each
 * dispatches on the item's exact runtime Type, comparing against the mock natural and legal person
 * classes, and ignores empty text.
 */
using System;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class PositionJobFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Должность"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.Subject;
            }
        }
        public char Id
        {
            get { return 'x'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // For a natural person, the position goes on the item itself through IPositioned; for
            // a legal person, it goes on its Chief. Type equality is exact, so a subclass of
            // either mock type matches neither branch and nothing is written.
            if (txt != "")
                if (em.Type == typeof(GALRIRIX.Economic.Subjects.Mock.NaturalPerson))
                    (em as IPositioned).Position = txt;
                else if (em.Type == typeof(GALRIRIX.Economic.Subjects.Mock.LegalPerson))
                    (em as GALRIRIX.Economic.Subjects.Mock.LegalPerson).Chief.Position = txt;
        }
        #endregion
        public static PositionJobFormat Instance = new PositionJobFormat();
    }

    public class UnderFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Действует на основании"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.Subject;
            }
        }
        public char Id
        {
            get { return 'v'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Both branches write to the Chief's DocumentBase, one through each mock type. Any
            // other item type, and empty text, leave the item unchanged.
            if (txt != "")
                if (em.Type == typeof(GALRIRIX.Economic.Subjects.Mock.NaturalPerson))
                    (em as GALRIRIX.Economic.Subjects.Mock.NaturalPerson).Chief.DocumentBase = txt;
                else if (em.Type == typeof(GALRIRIX.Economic.Subjects.Mock.LegalPerson))
                    (em as GALRIRIX.Economic.Subjects.Mock.LegalPerson).Chief.DocumentBase = txt;
        }
        #endregion
        public static UnderFormat Instance = new UnderFormat();
    }



}
