/*
 * Builds the set of cell parsers for a predefined import format. PredefinedBase creates its
 * TableParsers on first access: it instantiates each type in TypesUsualParsers, then lets
 * PrepTableParsers adjust the table, for example by adding groups. TableParsers indexes the plain
 * and grouped parsers by their one-character Id for lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;



namespace GALRIRIX.Economic.Import
{
    public abstract class PredefinedBase
    {
        private TableParsers _TableParsers;
        public TableParsers TableParsers
        {
            get
            {
                if (_TableParsers == null)
                {
                    _TableParsers = new TableParsers();
                    _TableParsers.Parsers = InitUsualParsers();
                    PrepTableParsers(_TableParsers);
                }
                return _TableParsers;
            }
        }
        protected abstract Type[] TypesUsualParsers { get; }
        public abstract ICellParser FindParserById(char id);

        protected ICellParser[] InitUsualParsers()
        {
            List<ICellParser> usual_parsers = new List<ICellParser>();
            foreach (Type type_of_parser in TypesUsualParsers)
            {
                // Each listed type needs a public parameterless constructor; otherwise
                // Activator.CreateInstance throws.
                usual_parsers.Add((ICellParser)Activator.CreateInstance(type_of_parser));
            }
            return usual_parsers.ToArray();
        }
        protected virtual void PrepTableParsers(TableParsers table_parsers)
        {
        }
    }
    public class TableParsers
    {
        public ICellParser[] Parsers = new ICellParser[0];
        public GroupParsers[] GroupParsers = new GroupParsers[0];

        Dictionary<char, ICellParser> _hashParsers;
        public Dictionary<char, ICellParser> HashParsers
        {
            get
            {
                // Built once from Parsers and then from each group; changes to Parsers or
                // GroupParsers after the first access are not reflected.
                if (_hashParsers == null)
                {
                    _hashParsers = new Dictionary<char, ICellParser>();
                    FillHash(_hashParsers, Parsers);
                    if (GroupParsers != null)
                    {
                        foreach (GroupParsers group in GroupParsers)
                        {
                            FillHash(_hashParsers, group.Parsers);
                        }
                    }
                }
                return _hashParsers;
            }
        }
        void FillHash(Dictionary<char, ICellParser> _hash , ICellParser[] _parsers)
        {
            if (_parsers != null)
            {
                foreach (ICellParser p in _parsers)
                {
                    // Ids must be unique across the plain and grouped parsers; for example, two
                    // custom field parsers both report 'G', so the second one throws here.
                    if (_hash.ContainsKey(p.Id)) throw new Exception("Уже есть id парсера");
                    _hash.Add(p.Id, p);
                }
            }
        }

        public ICellParser FindParserByName(string parserName)
        {
            // Returns the first parser whose Name matches exactly, or null; this call builds the
            // hash if it is not built yet.
            ICellParser parser = FindParserByName(parserName, HashParsers.Values.ToArray());
            if (parser != null) return parser;

            return null;
        }

        public ICellParser FindParserByName(string name, ICellParser[] parsers)
        {
            return parsers.FirstOrDefault(p => p.Name == name);
        }
    }
    public class GroupParsers
    {
        public GroupParsers(string name, ICellParser[] parsers)
        {
            Name = name;
            Parsers = parsers;
        }
        string _name;
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        ICellParser[] _parsers;
        public ICellParser[] Parsers
        {
            get { return _parsers; }
            set { _parsers = value; }
        }
    }
}
