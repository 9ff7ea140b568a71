/*
 * Lists the project groups the given user can reach and lets a new group be added by title.
 * FillList asks the controller for the groups where the user holds any role, or all groups for an
 * administrator, and binds them to the list. Adding a group saves the trimmed title, clears the
 * box, reloads the list and then raises ProjectGroupAdded.
 */
using System;
using System.Windows.Forms;
using GARTARO.Domain;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary>The project groups the user works in (an administrator: all), where a new group is added.</summary>
    public class FormProjectGroupList : Form
    {
        private readonly UserPermissionController _controller;
        private readonly User _user;
        /// <summary>
        /// DisplayMember shows each bound ProjectGroup by its Title.
        /// </summary>
        private readonly ListBox _list = new ListBox { Dock = DockStyle.Fill, DisplayMember = "Title" };
        private readonly TextBox _title = new TextBox { Dock = DockStyle.Fill };

        /// <summary>Raised after a group is added.</summary>
        public event Action ProjectGroupAdded;

        public FormProjectGroupList(UserPermissionController controller, User user)
        {
            _controller = controller;
            _user = user;
            Text = "Рабочие группы";
            Width = 420;
            Height = 360;
            StartPosition = FormStartPosition.CenterParent;
            var add = new Button { Text = "Добавить", Dock = DockStyle.Right };
            add.Click += OnAdd;
            var bottom = new Panel { Dock = DockStyle.Bottom, Height = 26 };
            bottom.Controls.Add(_title);
            bottom.Controls.Add(add);
            // The bottom panel is added after the Fill list, so it is docked first and the list
            // takes the space left over.
            Controls.Add(_list);
            Controls.Add(bottom);
            FillList();
        }

        private void FillList()
        {
            // Passing int.MaxValue as the level means any role the user holds in a group qualifies
            // that group.
            _list.DataSource = _controller.GetAvailableProjectGroup(_user, int.MaxValue);
        }

        private void OnAdd(object sender, EventArgs e)
        {
            // A blank or whitespace-only title adds nothing and leaves the list as it was.
            if (_title.Text.Trim().Length == 0) return;
            _controller.AddProjectGroup(_title.Text.Trim());
            _title.Clear();
            // The new group has no roles yet, so after the reload it appears when the query treats
            // the user as an administrator.
            FillList();
            ProjectGroupAdded?.Invoke();
        }
    }
}
