using System;
using System.Data;

namespace GARTARO.Data.CS.UserPermission
{
    /// <summary>A user of the program as the permission checks see him.</summary>
    public class User
    {
        public Guid Id { get; set; }
        public string Login { get; set; }
    }

    /// <summary>The users' rights, read on the connection it is given.</summary>
    public class UserPermissionController
    {
        private readonly IDbConnection _conn;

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
    }
}
