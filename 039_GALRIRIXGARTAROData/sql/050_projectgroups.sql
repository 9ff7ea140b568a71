-- The enterprise edition's project groups (GARTARO.Data.CS.UserPermission of 013): the procedures
-- are grouped into project groups (ManagerProcedure.project_group_id; a procedure without one
-- belongs to the default group), and a user holds one role in each group he works in.
-- Re-runnable: scripts/db.sh applies every part's sql/*.sql at each start.

CREATE TABLE IF NOT EXISTS ProjectGroup (
    project_group_id uuid PRIMARY KEY,
    title text NOT NULL,
    is_default boolean NOT NULL DEFAULT false
);

-- The roles of a group. As with UserList.accesslevel, the lower permission_level the more the role
-- may do: a role of level L reaches the group wherever a level of L or more is asked for.
CREATE TABLE IF NOT EXISTS UserRole (
    role_id uuid PRIMARY KEY,
    title text NOT NULL,
    permission_level integer NOT NULL
);

CREATE TABLE IF NOT EXISTS ProjectGroupUserRole (
    project_group_id uuid NOT NULL REFERENCES ProjectGroup (project_group_id) ON DELETE CASCADE,
    user_id uuid NOT NULL REFERENCES UserList (user_id) ON DELETE CASCADE,
    role_id uuid NOT NULL REFERENCES UserRole (role_id),
    PRIMARY KEY (project_group_id, user_id)
);
CREATE INDEX IF NOT EXISTS projectgroupuserrole_user_id ON ProjectGroupUserRole (user_id);

-- What a first start needs: the default group new procedures go to, and the roles to hand out
-- (the leader; an employee, who works the procedures and exchanges their data; an observer, who reads them).
INSERT INTO ProjectGroup (project_group_id, title, is_default)
    VALUES ('5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01', 'Основная рабочая группа', true) ON CONFLICT DO NOTHING;
INSERT INTO UserRole (role_id, title, permission_level) VALUES
    ('5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e11', 'Руководитель', 1),
    ('5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e12', 'Сотрудник', 3),
    ('5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e13', 'Наблюдатель', 4)
    ON CONFLICT DO NOTHING;
