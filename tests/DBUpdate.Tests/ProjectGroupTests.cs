/*
 * Integration tests of project groups and user roles, run on a PostgreSQL database rebuilt for
 * each test from the schema scripts; the scripts' seed data supplies the default group and the
 * roles. The constructor drops, recreates and scripts the database. It then stores the open
 * connection in the static DB.g_Connection, since the ProjectGroupController.Instance calls below
 * are given no connection. Dispose clears that static before closing the connection. Tests mix
 * UserPermissionController calls with rows inserted straight through Execute.
 */
using System;
using System.IO;
using System.Linq;
using GALRIRIX.GARTARO.Data;
using GARTARO.Data.CS.UserPermission;
using GARTARO.Domain;
using GARTARO.Domain.Enums;
using Npgsql;
using Xunit;

namespace DBUpdate.Tests
{
    /// <summary>
    /// The enterprise edition's project groups, on a fresh database gartaro_projectgroup_test built
    /// from 039's schema (its seeds: the default group and the roles) on the local PostgreSQL.
    /// </summary>
    public class ProjectGroupTests : IDisposable
    {
        private const string Server = "Host=localhost;Port=5432;Username=gartaro;Password=gartaro;Pooling=false;";
        private const string Database = "gartaro_projectgroup_test";
        /// <summary>
        /// Ids of rows seeded by the schema scripts (the default group and two roles); the tests
        /// pick roles out by these ids.
        /// </summary>
        private static readonly Guid DefaultGroup = new Guid("5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01");
        private static readonly Guid Employee = new Guid("5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e12");
        private static readonly Guid Observer = new Guid("5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e13");
        private readonly NpgsqlConnection conn;

        public ProjectGroupTests()
        {
            using (var admin = new NpgsqlConnection(Server + "Database=postgres"))
            {
                admin.Open();
                Execute(admin, $"DROP DATABASE IF EXISTS {Database} WITH (FORCE)");
                Execute(admin, $"CREATE DATABASE {Database}");
            }
            conn = new NpgsqlConnection(Server + "Database=" + Database);
            conn.Open();
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData")))
                dir = dir.Parent;
            foreach (string file in Directory.GetFiles(Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData", "sql"), "*.sql").OrderBy(f => f, StringComparer.Ordinal))
                Execute(conn, File.ReadAllText(file));
            DB.g_Connection = conn;
        }

        public void Dispose()
        {
            DB.g_Connection = null;
            conn.Dispose();
        }

        [Fact]
        public void UsersRoleInTheProceduresGroup_IsFoundAsTheWindowTitleFindsIt()
        {
            var controller = new UserPermissionController(conn);
            ProjectGroup group = controller.AddProjectGroup("Отдел банкротства");
            Guid userId = AddUser("ivanov", 5);
            controller.SetUserRole(userId, group.Id, controller.GetRoles().Single(r => r.Id == Employee));
            Guid manprocId = AddProcedure(group.Id);

            ProjectGroup procedureGroup = ProjectGroupController.Instance.GetByManProcId(manprocId);
            User user = controller.GetUserById(userId);

            Assert.Equal("Отдел банкротства", procedureGroup.Title);
            // Single requires the user to hold exactly one role in the procedure's group, and the
            // expected title is that of the seeded Employee role.
            Assert.Equal("Сотрудник", user.UserRoles.Single(r => r.ProjectGroup.Id == procedureGroup.Id).Role.Title);
        }

        [Fact]
        public void AvailableGroups_KeepTheRolesOfTheLevelAsked_AndAdministratorsReachAll()
        {
            var controller = new UserPermissionController(conn);
            ProjectGroup worked = controller.AddProjectGroup("Работа"), read = controller.AddProjectGroup("Чтение");
            Guid userId = AddUser("petrov", 5);
            // @p2, the user, is reused in both rows: the Employee role in worked and the Observer
            // role in read.
            Execute(conn, "INSERT INTO ProjectGroupUserRole (project_group_id, user_id, role_id) VALUES (@p0, @p2, @p3), (@p1, @p2, @p4)",
                    worked.Id, read.Id, userId, Employee, Observer);
            // Neither procedure is in worked, so that group gives the user no procedures.
            Guid ungrouped = AddProcedure(null), inRead = AddProcedure(read.Id);
            User user = controller.GetUserById(userId), admin = controller.GetUserById(AddUser("admin", 1));

            // Asked at level 3, only worked, where the user is Employee, is expected; read, held
            // as Observer, is left out.
            Assert.Equal(new[] { worked.Id }, controller.GetAvailableProjectGroup(user, 3).Select(g => g.Id));
            var readable = controller.GetAvailableProjectGroup(user, (int)OperationPermission.Read);
            // At Read level the groups reached hold only inRead; the ungrouped procedure is not
            // reached by this user.
            Assert.Equal(new[] { inRead }, controller.GetAvailableProceduresIdByProjectGroupList(readable));
            var all = controller.GetAvailableProjectGroup(admin, 1);
            // The administrator reaches all three groups (the seeded default one and the two made
            // here) and, through them, both procedures.
            Assert.Equal(3, all.Count);
            Assert.Equal(new[] { ungrouped, inRead }.OrderBy(g => g), controller.GetAvailableProceduresIdByProjectGroupList(all).OrderBy(g => g));
            // A procedure with a null project_group_id resolves to the seeded default group.
            Assert.Equal(DefaultGroup, ProjectGroupController.Instance.GetByManProcId(ungrouped).Id);
        }

        private Guid AddUser(string login, int accessLevel)
        {
            Guid id = Guid.NewGuid();
            Execute(conn, "INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, @p2)", id, login, accessLevel);
            return id;
        }

        private Guid AddProcedure(Guid? projectGroupId)
        {
            Guid id = Guid.NewGuid();
            // A SQL NULL must be sent as DBNull.Value; the cast to object lets ?? put the Guid?
            // and DBNull.Value in one expression.
            Execute(conn, "INSERT INTO ManagerProcedure (manproc_id, project_group_id) VALUES (@p0, @p1)", id, (object)projectGroupId ?? DBNull.Value);
            return id;
        }

        private static void Execute(NpgsqlConnection connection, string sql, params object[] args)
        {
            using (var cmd = new NpgsqlCommand(sql, connection))
            {
                for (int i = 0; i < args.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, args[i]);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
