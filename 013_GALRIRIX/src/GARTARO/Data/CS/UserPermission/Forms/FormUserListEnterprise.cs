using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Domain;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary>
    /// The users and their role in each project group (the enterprise edition: every group; else
    /// the group given, or the default one). Choosing a role in a cell gives it to the user at once; an empty cell
    /// takes him out of the group.
    /// </summary>
    public class FormUserListEnterprise : Form
    {
        private readonly UserPermissionController _controller;
        private readonly List<User> _users;
        private readonly List<ProjectGroup> _groups;
        private readonly List<UserRole> _roles;
        private readonly DataGridView _grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false };

        /// <summary>Raised after a user's role in a group has changed.</summary>
        public event Action ChangedUserRoleProjectGroups;

        public FormUserListEnterprise(IDbConnection conn, User currentUser, Guid projectGroupId, bool isEnterprise)
        {
            _controller = new UserPermissionController(conn);
            _users = _controller.GetUserList();
            _groups = _controller.GetProjectGroups().Where(g => isEnterprise || g.Id == projectGroupId).ToList();
            // Outside the enterprise edition the callers give the manager's id, which names no
            // group: the users' roles are then those of the default group.
            if (!isEnterprise && _groups.Count == 0)
            {
                ProjectGroup defaultGroup = ProjectGroupController.Instance.GetDefaultProjectGroup();
                if (defaultGroup != null) _groups.Add(defaultGroup);
            }
            _roles = _controller.GetRoles();
            Text = "Список пользователей";
            Width = 720;
            Height = 440;
            StartPosition = FormStartPosition.CenterParent;
            _grid.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Логин", ReadOnly = true });
            _grid.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "ФИО", ReadOnly = true });
            foreach (ProjectGroup group in _groups)
            {
                var column = new DataGridViewComboBoxColumn { HeaderText = group.Title };
                column.Items.Add(string.Empty);
                column.Items.AddRange(_roles.Select(r => (object)r.Title).ToArray());
                _grid.Columns.Add(column);
            }
            foreach (User user in _users)
            {
                var cells = new List<object> { user.Login, user.FullName };
                List<ProjectGroupUserRole> userRoles = _controller.GetProjectGroupRoles(user);
                cells.AddRange(_groups.Select(g => (object)(userRoles.FirstOrDefault(r => r.ProjectGroup.Id == g.Id)?.Role.Title ?? string.Empty)));
                _grid.Rows.Add(cells.ToArray());
            }
            _grid.CurrentCellDirtyStateChanged += (s, e) => _grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            _grid.CellValueChanged += OnCellValueChanged;
            Controls.Add(_grid);
        }

        private void OnCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 2) return;
            string title = _grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value as string;
            _controller.SetUserRole(_users[e.RowIndex].Id, _groups[e.ColumnIndex - 2].Id, _roles.FirstOrDefault(r => r.Title == title));
            ChangedUserRoleProjectGroups?.Invoke();
        }
    }
}
