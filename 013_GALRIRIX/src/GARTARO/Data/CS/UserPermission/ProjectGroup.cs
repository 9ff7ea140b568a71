using System;
using System.Collections.Generic;

namespace GARTARO.Domain
{
    /// <summary>A user of the program as the permission checks see him (a UserList row with his roles).</summary>
    public class User
    {
        public Guid Id { get; set; }
        public string Login { get; set; }
        public string FullName { get; set; } = string.Empty;
        /// <summary>The manager he works for (Guid.Empty: none).</summary>
        public Guid ManagerId { get; set; }
        /// <summary>His role in each project group he works in.</summary>
        public List<ProjectGroupUserRole> UserRoles { get; set; } = new List<ProjectGroupUserRole>();
    }

    /// <summary>A project group of the enterprise edition: the procedures its users work on.</summary>
    public class ProjectGroup
    {
        public Guid Id { get; set; }
        public string Title { get; set; }
    }

    /// <summary>A role a user may hold in a group; the lower PermissionLevel, the more it may do.</summary>
    public class UserRole
    {
        public Guid Id { get; set; }
        public string Title { get; set; }
        public int PermissionLevel { get; set; }
    }

    /// <summary>The role of a user in one project group.</summary>
    public class ProjectGroupUserRole
    {
        public ProjectGroup ProjectGroup { get; set; }
        public UserRole Role { get; set; }
    }
}

namespace GARTARO.Domain.Enums
{
    /// <summary>The permission levels asked of a group's role (UserRole.permission_level).</summary>
    public enum OperationPermission
    {
        Read = 4
    }
}
