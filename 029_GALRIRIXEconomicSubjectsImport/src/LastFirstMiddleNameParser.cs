/*
 * Splits one cell into last, first and middle name with a single regular expression and writes
 * each non-empty part onto the item as INaturalPerson. If the text does not match, nothing is
 * written. An ArgumentException raised while matching is reported in a message box instead of
 * being thrown.
 */
using System;
using GALRIRIX.Economic.Import;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class LastFirstMiddleNameParser: ICellParser 
    {
        public static ICellParser Instance = new LastFirstMiddleNameParser();

        #region ICellParser Members

        public char Id
        {
            get { return 'T'; }
        }

        public string Name
        {
            get
            {
                return "Распознать: ФИО";
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                return "NaturalPerson";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            Match m = null;
            try
            {
                // The pattern needs three parts: a run of non-spaces, whitespace, a part without
                // spaces or dots, then whitespace or a dot, then a third such part. "Aaa Bbb Ccc"
                // gives Aaa, Bbb and Ccc, and "Aaa B.C." gives Aaa, B and C. Two words such as
                // "Aaa Bbb" do not match at all.
                m = Regex.Match(txt, @"([^\s]+)\s+([^\s.][^\s.]*)(?:\s+|\.)([^\s.][^\s.]*)");
                string v;
                if (m.Groups[1].Success)
                {
                    // The trim strips commas and spaces at the ends, so "Aaa, Bbb Ccc" still
                    // stores the last name as "Aaa".
                    v = m.Groups[1].Value.Trim(new char[] { ',', ' ' });
                    if (v != "") ((INaturalPerson)em).LastName = v;
                }
                if (m.Groups[2].Success)
                {
                    v = m.Groups[2].Value.Trim(new char[] { ',', ' ' });
                    if (v != "") ((INaturalPerson)em).FirstName = v;
                }
                if (m.Groups[3].Success)
                {
                    v = m.Groups[3].Value.Trim(new char[] { ',', ' ' });
                    if (v != "") ((INaturalPerson)em).MiddleName = v;
                }
            }
            catch (ArgumentException)
            {
                // Regex.Match throws ArgumentNullException, a subclass of ArgumentException, for
                // null text, so a null cell also lands here and shows the message.
                MessageBox.Show("Ошибка синтаксиса в регекспе!");
            }
        }

        #endregion
    }
}
