// Stand-in for the Xceed component Xceed.Grid: groups of data rows, written from the project's callers.
// A Group in GroupTemplates says what to group by; the grid makes one Group per value, copying the
// template's header and footer rows, and raises GroupAdded for each.
using System;
using System.Collections.Generic;
using System.Drawing;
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

        private bool m_collapsed;
        private bool? m_visible;
        private readonly RowList m_headerRows, m_footerRows;

        protected GroupBase()
        {
            m_headerRows = new RowList(this, true);
            m_footerRows = new RowList(this, false);
        }

        public event EventHandler CollapsedChanged;

        public string Title { get; set; }

        public RowList HeaderRows { get { return m_headerRows; } }

        public RowList FooterRows { get { return m_footerRows; } }

        /// <summary>Whether the group is shown; by default it is.</summary>
        public bool Visible
        {
            get { return m_visible ?? true; }
            set { m_visible = value; if (m_grid != null) m_grid.InvalidateLayout(true); }
        }

        /// <summary>Drops the visibility set on the group: it is shown again.</summary>
        public void ResetVisible()
        {
            m_visible = null;
            if (m_grid != null) m_grid.InvalidateLayout(true);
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

        internal void SetCollapsedSilently(bool value) { m_collapsed = value; }

        public void Expand() { Collapsed = false; }

        public void Collapse() { Collapsed = true; }
    }

    /// <summary>The margin at the left of a group's rows.</summary>
    public class GroupMargin
    {
        public Color BackColor { get; set; } = Color.Empty;
    }

    public class Group : GroupBase
    {
        internal Group m_parentGroup;
        internal Group m_template;

        public Group() { }

        public Group(string groupBy) { GroupBy = groupBy; }

        /// <summary>A group whose rows are indented by the given margin.</summary>
        public Group(GroupMargin margin) { Margin = margin; }

        protected Group(Group template)
        {
            m_template = template;
            GroupBy = template.GroupBy;
            Margin = template.Margin;
            BackColor = template.BackColor;
            GroupByRowTitle = template.GroupByRowTitle;
            SetCollapsedSilently(template.Collapsed);
            foreach (Row r in template.HeaderRows) HeaderRows.Add(r.Clone());
            foreach (Row r in template.FooterRows) FooterRows.Add(r.Clone());
        }

        protected virtual Group CreateInstance() { return new Group(this); }

        internal Group Clone() { return CreateInstance(); }

        /// <summary>The field name of the column the rows are grouped by.</summary>
        public string GroupBy { get; set; }

        /// <summary>The value the rows of the group share.</summary>
        public object Key { get; internal set; }

        public Group ParentGroup { get { return m_parentGroup; } }

        public GroupMargin Margin { get; }

        /// <summary>The colour of the group's margin where the margin sets none.</summary>
        public Color BackColor { get; set; } = Color.Empty;

        /// <summary>The name the group-by row shows for this grouping, instead of the column's title.</summary>
        public string GroupByRowTitle { get; set; }
    }
}
