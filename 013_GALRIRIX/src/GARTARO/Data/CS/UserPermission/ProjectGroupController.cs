using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GALRIRIX.GARTARO.Data;
using GARTARO.Domain;

namespace GARTARO.Data.CS.UserPermission
{
    /// <summary>
    /// The project group of a procedure, read on the program's connection (DB.g_Connection). A
    /// procedure without a group (ManagerProcedure.project_group_id null) is in the default group.
    /// </summary>
    public class ProjectGroupController
    {
        private const string GroupColumns = "SELECT g.project_group_id, g.title FROM ";

        public static ProjectGroupController Instance { get; } = new ProjectGroupController();

        private ProjectGroupController()
        {
        }

        /// <summary>The group of the procedure; null when there is no such procedure.</summary>
        public ProjectGroup GetByManProcId(Guid manProcId)
        {
            return Read(GroupColumns + "ManagerProcedure mp JOIN ProjectGroup g ON g.project_group_id = mp.project_group_id " +
                        "OR (mp.project_group_id IS NULL AND g.is_default) WHERE mp.manproc_id = @p0 LIMIT 1", manProcId);
        }

        /// <summary>The group a new procedure goes to.</summary>
        public ProjectGroup GetDefaultProjectGroup()
        {
            return Read(GroupColumns + "ProjectGroup g WHERE g.is_default ORDER BY g.title LIMIT 1");
        }

        private static ProjectGroup Read(string sql, params object[] args)
        {
            return ToProjectGroups(DataAccess.Fill(DB.g_Connection, new DataTable(), sql, args)).FirstOrDefault();
        }

        internal static List<ProjectGroup> ToProjectGroups(DataTable table)
        {
            return table.Rows.Cast<DataRow>().Select(ToProjectGroup).ToList();
        }

        internal static ProjectGroup ToProjectGroup(DataRow row)
        {
            return new ProjectGroup { Id = (Guid)row["project_group_id"], Title = row["title"] as string };
        }
    }
}
