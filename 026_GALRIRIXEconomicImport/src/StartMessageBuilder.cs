/*
 * Builds the progress texts for importing items: the start of writing with the item count, one
 * line per item, an item with its transaction warnings, and an item that already exists. Positions
 * are stored 0-based and shown 1-based.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

using GALRIRIX.Common;
using GALRIRIX.BLL;



namespace GALRIRIX.Economic.Import
{

    public class StartMessageBuilder : IMessageBuilder
    {
        private long _length;
        public StartMessageBuilder(long length)
        {
            _length = length;
        }
        public string MessageText
        {
            get
            {
                // The count is also passed to Russian_numeral to choose the noun form.
                return String.Format(
                    "Начинается запись ({0} {1}).", _length, Russian_numeral.objects.numeral((int)_length));
            }
        }
    }

    public class InfoMessageBuilder : IMessageBuilder
    {
        protected string _name_item;
        protected int i;
        public InfoMessageBuilder(string name_item, int i)
        {
            _name_item = name_item;
            this.i = i;
        }
        public virtual string MessageText
        {
            get
            {
                // For example, i = 0 and name "A" give "1-й элемент : <A>".
                return String.Format("{0}-й элемент : <{1}>", i + 1, _name_item);
            }
        }
    }

    public class TransactionWarningsMessageBuilder : InfoMessageBuilder
    {
        IEnumerable _warnings;

        public TransactionWarningsMessageBuilder(string name_item, int i, IEnumerable warnings) : base(name_item, i) 
        {
             _warnings = warnings;
        }
        public override string MessageText
        {
            get
            {
                StringBuilder text = new StringBuilder();
                text.AppendFormat("При добавлении {0}-го объекта <{1}>", i + 1, _name_item);
                // Each warning goes on its own line, indented two spaces; every element must be a
                // string, or the foreach cast throws InvalidCastException.
                foreach (string warning in _warnings)
                {
                    text.Append("\r\n");
                    text.Append("  ");
                    text.Append(warning);
                }
                return text.ToString();
            }
        }
    }

    public class AlreadyExistsMessageBuilder : InfoMessageBuilder
    {
        public AlreadyExistsMessageBuilder(string name_item, int i)
            : base(name_item, i) { }
        public override string MessageText { get { return String.Format("{0}-й объект уже есть в базе (<{1}>)", i + 1, _name_item); } }
    }
}
