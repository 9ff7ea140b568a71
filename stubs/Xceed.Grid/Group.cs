// Stand-in for the Xceed component Xceed.Grid: groups of data rows, written from the project's callers.
// A Group in GroupTemplates says what to group by; the grid makes one Group per value, copying the
// template's header and footer rows, and raises GroupAdded for each.
using System;
using System.Collections.Generic;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    public abstract class GroupBase
    {
        internal readonly List<Group> m_groups = new List<Group>();
        internal readonly List<DataRow> m_rows = new List<DataRow>();
        internal GridControl m_grid;

        public GridControl ParentGrid { get { return m_grid; } }

        public GridControl GridControl { get { return m_grid; } }

        /// <summary>The depth of the group: 0 for the groups of the first level.</summary>
        public int Level { get { var g = this as Group; return g == null || g.m_parentGroup == null ? 0 : g.m_parentGroup.Level + 1; } }

        /// <summary>The subgroups of the group.</summary>
        public IList<Group> Groups { get { return m_groups.AsReadOnly(); } }

        /// <summary>The data rows of the group and of its subgroups, in the order shown.</summary>
        public ReadOnlyDataRowList GetSortedDataRows(bool recursive)
        {
            var rows = new List<DataRow>();
            Collect(rows, recursive);
            return new ReadOnlyDataRowList(rows);
        }

        internal void Collect(List<DataRow> rows, bool recursive)
        {
            if (m_groups.Count == 0) rows.AddRange(m_rows);
            else if (recursive) foreach (Group g in m_groups) g.Collect(rows, true);
        }
    }

    public class Group : GroupBase
    {
        private bool m_collapsed, m_visible = true;
        private readonly RowList m_headerRows, m_footerRows;
        internal Group m_parentGroup;
        internal Group m_template;

        public Group()
        {
            m_headerRows = new RowList(this, true);
            m_footerRows = new RowList(this, false);
        }

        public Group(string groupBy) : this() { GroupBy = groupBy; }

        protected Group(Group template) : this()
        {
            m_template = template;
            GroupBy = template.GroupBy;
            m_collapsed = template.m_collapsed;
            foreach (Row r in template.HeaderRows) m_headerRows.Add(r.Clone());
            foreach (Row r in template.FooterRows) m_footerRows.Add(r.Clone());
        }

        protected virtual Group CreateInstance() { return new Group(this); }

        internal Group Clone() { return CreateInstance(); }

        public event EventHandler CollapsedChanged;

        /// <summary>The field name of the column the rows are grouped by.</summary>
        public string GroupBy { get; set; }

        /// <summary>The value the rows of the group share.</summary>
        public object Key { get; internal set; }

        public string Title { get; set; }

        public Group ParentGroup { get { return m_parentGroup; } }

        public RowList HeaderRows { get { return m_headerRows; } }

        public RowList FooterRows { get { return m_footerRows; } }

        public bool Visible
        {
            get { return m_visible; }
            set { m_visible = value; if (m_grid != null) m_grid.InvalidateLayout(true); }
        }

        public bool Collapsed
        {
            get { return m_collapsed; }
            set
            {
                if (m_collapsed == value) return;
                m_collapsed = value;
                CollapsedChanged?.Invoke(this, EventArgs.Empty);
                if (m_grid != null) m_grid.InvalidateLayout(true);
            }
        }

        public void Expand() { Collapsed = false; }

        public void Collapse() { Collapsed = true; }
    }
}
