using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using GALRIRIX.GARTARO.Data;
using GARTARO.Data.CS.UserPermission.Forms;
using GARTARO.Domain;

namespace GARTARO.Data.CS.UserPermission
{
    /// <summary>
    /// The users' rights, read on the connection it is given: the users, their roles in the project
    /// groups, the groups and procedures a user reaches. Administrators (UserList.accesslevel 0 or
    /// 1, as PermissionChecker counts them) reach every group.
    /// </summary>
    public class UserPermissionController
    {
        private const string UserColumns = "SELECT user_id, login, fullname, manager_id FROM UserList ";
        private readonly IDbConnection _conn;

        /// <summary>Raised when ShowProjectGroupList has added a group.</summary>
        public event Action ProjectGroupAdded;

        public UserPermissionController(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>The administrator: the user of the lowest access level; null when there are no users.</summary>
        public User GetSuperUser()
        {
            using (IDbCommand cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT user_id, login FROM UserList ORDER BY accesslevel, login LIMIT 1";
                using (IDataReader reader = cmd.ExecuteReader())
                    return reader.Read() ? new User { Id = reader.GetGuid(0), Login = reader.GetString(1) } : null;
            }
        }

        /// <summary>The user with his roles in the groups; null when there is none.</summary>
        public User GetUserById(Guid id)
        {
            User user = ToUsers(Query(UserColumns + "WHERE user_id = @p0", id)).FirstOrDefault();
            if (user != null) user.UserRoles = GetProjectGroupRoles(user);
            return user;
        }

        /// <summary>All users.</summary>
        public List<User> GetUserList()
        {
            return ToUsers(Query(UserColumns + "ORDER BY login"));
        }

        /// <summary>The users of the manager.</summary>
        public List<User> GetUserList(Guid managerId)
        {
            return ToUsers(Query(UserColumns + "WHERE manager_id = @p0 ORDER BY login", managerId));
        }

        /// <summary>The user's role in each group he works in.</summary>
        public List<ProjectGroupUserRole> GetProjectGroupRoles(User user)
        {
            DataTable table = Query("SELECT g.project_group_id, g.title, r.role_id, r.title AS role_title, r.permission_level " +
                                    "FROM ProjectGroupUserRole ur JOIN ProjectGroup g ON g.project_group_id = ur.project_group_id " +
                                    "JOIN UserRole r ON r.role_id = ur.role_id WHERE ur.user_id = @p0 ORDER BY g.title", user.Id);
            return table.Rows.Cast<DataRow>().Select(row => new ProjectGroupUserRole
            {
                ProjectGroup = ProjectGroupController.ToProjectGroup(row),
                Role = ToRole(row, "role_title")
            }).ToList();
        }

        /// <summary>
        /// The groups in which the user's role has the permission level asked for or a lower
        /// (stronger) one; every group for an administrator.
        /// </summary>
        public List<ProjectGroup> GetAvailableProjectGroup(User user, int permissionLevel)
        {
            return ProjectGroupController.ToProjectGroups(Query(
                "SELECT g.project_group_id, g.title FROM ProjectGroup g " +
                "WHERE EXISTS (SELECT 1 FROM UserList u WHERE u.user_id = @p0 AND u.accesslevel <= 1) " +
                "OR EXISTS (SELECT 1 FROM ProjectGroupUserRole ur JOIN UserRole r ON r.role_id = ur.role_id " +
                "WHERE ur.project_group_id = g.project_group_id AND ur.user_id = @p0 AND r.permission_level <= @p1) " +
                "ORDER BY g.title", user.Id, permissionLevel));
        }

        /// <summary>The procedures (manproc_id) of the groups; a procedure without a group is in the default one.</summary>
        public List<Guid> GetAvailableProceduresIdByProjectGroupList(List<ProjectGroup> projectGroups)
        {
            DataTable table = Query("SELECT mp.manproc_id FROM ManagerProcedure mp WHERE COALESCE(mp.project_group_id, " +
                                    "(SELECT project_group_id FROM ProjectGroup WHERE is_default LIMIT 1)) = ANY(@p0)",
                                    projectGroups.Select(g => g.Id).ToArray());
            return table.Rows.Cast<DataRow>().Select(row => (Guid)row["manproc_id"]).ToList();
        }

        /// <summary>Moves the procedure into the group.</summary>
        public void SetProjectGroupForManProcId(Guid manProcId, ProjectGroup projectGroup)
        {
            DataAccess.Execute(_conn, "UPDATE ManagerProcedure SET project_group_id = @p0 WHERE manproc_id = @p1", projectGroup.Id, manProcId);
        }

        /// <summary>All groups.</summary>
        public List<ProjectGroup> GetProjectGroups()
        {
            return ProjectGroupController.ToProjectGroups(Query("SELECT project_group_id, title FROM ProjectGroup ORDER BY title"));
        }

        /// <summary>A new group of the title.</summary>
        public ProjectGroup AddProjectGroup(string title)
        {
            var group = new ProjectGroup { Id = Guid.NewGuid(), Title = title };
            DataAccess.Execute(_conn, "INSERT INTO ProjectGroup (project_group_id, title) VALUES (@p0, @p1)", group.Id, group.Title);
            return group;
        }

        /// <summary>The roles, the strongest first.</summary>
        public List<UserRole> GetRoles()
        {
            DataTable table = Query("SELECT role_id, title, permission_level FROM UserRole ORDER BY permission_level, title");
            return table.Rows.Cast<DataRow>().Select(row => ToRole(row, "title")).ToList();
        }

        /// <summary>Gives the user the role in the group; a null role takes him out of the group.</summary>
        public void SetUserRole(Guid userId, Guid projectGroupId, UserRole role)
        {
            DataAccess.Execute(_conn, "DELETE FROM ProjectGroupUserRole WHERE user_id = @p0 AND project_group_id = @p1", userId, projectGroupId);
            if (role != null)
                DataAccess.Execute(_conn, "INSERT INTO ProjectGroupUserRole (project_group_id, user_id, role_id) VALUES (@p0, @p1, @p2)",
                                   projectGroupId, userId, role.Id);
        }

        /// <summary>The list of the groups the user reaches, where new ones are added.</summary>
        public void ShowProjectGroupList(User user)
        {
            using (var form = new FormProjectGroupList(this, user))
            {
                form.ProjectGroupAdded += () => ProjectGroupAdded?.Invoke();
                form.ShowDialog();
            }
        }

        /// <summary>The user's login, name and roles.</summary>
        public void ShowUserProfile(User user)
        {
            var text = new StringBuilder();
            text.AppendLine("Логин: " + user.Login);
            text.AppendLine("ФИО: " + user.FullName);
            foreach (ProjectGroupUserRole role in GetProjectGroupRoles(user))
                text.AppendLine(string.Format("{0}: {1}", role.ProjectGroup.Title, role.Role.Title));
            MessageBox.Show(text.ToString(), "Профиль пользователя", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>What the roles may do.</summary>
        public void ShowRoleHelp()
        {
            var text = new StringBuilder();
            text.AppendLine("Роль пользователя в рабочей группе определяет, что он может делать с процедурами группы.");
            text.AppendLine("Чем меньше уровень доступа роли, тем больше она позволяет:");
            foreach (UserRole role in GetRoles())
                text.AppendLine(string.Format("{0} - уровень {1}", role.Title, role.PermissionLevel));
            text.AppendLine("Администраторы программы работают во всех рабочих группах.");
            MessageBox.Show(text.ToString(), "Роли пользователей", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private DataTable Query(string sql, params object[] args)
        {
            return DataAccess.Fill(_conn, new DataTable(), sql, args);
        }

        private static List<User> ToUsers(DataTable table)
        {
            return table.Rows.Cast<DataRow>().Select(row => new User
            {
                Id = (Guid)row["user_id"],
                Login = row["login"] as string,
                FullName = row["fullname"] as string ?? string.Empty,
                ManagerId = row["manager_id"] as Guid? ?? Guid.Empty
            }).ToList();
        }

        private static UserRole ToRole(DataRow row, string titleColumn)
        {
            return new UserRole { Id = (Guid)row["role_id"], Title = row[titleColumn] as string, PermissionLevel = (int)row["permission_level"] };
        }
    }
}
