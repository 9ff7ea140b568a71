/*
 * Runs a case-insensitive substring search over DataRow values and yields matches lazily in
 * portions of max_portion_size rows. With no columns configured, only column index 0 is tested;
 * otherwise each row counts once, on its first matching column. EndFind runs only after the whole
 * result has been enumerated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Data;
namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    public class SynchronousSearcher : ISearcher, IDisposable, ICustomPaused
    {
        private IEnumerable<DataRow> m_Rows;
        protected List<string> m_Columns;
        protected int max_portion_size = 10;
        int _pause;
        public int pause
        {
            get { return _pause; }
            set { _pause = value; }
        }

        public SynchronousSearcher() { }
        public SynchronousSearcher(IEnumerable<DataRow> rows) { m_Rows = rows; }
        public SynchronousSearcher(DataRowCollection rows) { m_Rows = rows.Cast<DataRow>().ToArray(); }
        public void LoadRows(DataRowCollection rows,List<string> columns) 
        {
            m_Rows = rows.Cast<DataRow>().ToArray();
            m_Columns = columns;
        }
        /// <summary>
        /// A column string that parses as an integer selects by index, otherwise by name, so "2"
        /// means the third column, never a column named "2". The same list object is yielded each
        /// time and cleared when enumeration resumes, so a portion's rows must be read before
        /// asking for the next one.
        /// </summary>
        private IEnumerable Search(DataRow row,string column,string txt,ICollection<DataRow> portion)
        {
            int i;
            if ((int.TryParse(column,out i)?row[i]:row[column]).ToString().ToLower().IndexOf(txt)>=0)
            {
                portion.Add(row);
                if (max_portion_size == portion.Count)
                {
                    yield return portion;
                    portion.Clear();
                }
            }
        }
        public IEnumerable Find(object otxt)
        {
            var txt = otxt.ToString().ToLower();
            var portion = new List<DataRow>();
            foreach (DataRow row in m_Rows)
            {
                if (m_Columns == null || m_Columns.Count == 0)
                {
                    foreach (var obj in Search(row, 0.ToString(), txt, portion))
                    {
                        yield return obj;
                    }
                }
                else
                {
                    bool found = false;
                    foreach (var column in m_Columns)
                    {
                        int before = portion.Count;
                        foreach (var obj in Search(row, column, txt, portion))
                        {
                            found = true;
                            yield return obj;
                        }
                        // Stops at the first column that added the row, so a row matching in
                        // several columns is added only once.
                        if (found || portion.Count != before) break;
                    }
                }
            }
            // Yields the remainder: with 23 matches and a size of 10, the portions are 10, 10,
            // then 3.
            if(portion.Count!=0)yield return portion;
            EndFind();
        }
        public IEnumerable<object> Search(object objSearch) { return Find(objSearch).Cast<object>(); }
        public bool EnableSearch { get; set; } = true;
        public virtual void EndFind() { }
        #region IDisposable Members

        public void Dispose() {}

        #endregion
    }
}
