-- The manager's task list (010's ManagerTaskController): one row per message a procedure owes to
-- the Fedresurs register; state 0 open, 1 resolved, 2 skipped, with who did it and when.
CREATE TABLE IF NOT EXISTS ManagerTask (
    task_id uuid PRIMARY KEY,
    manproc_id uuid NOT NULL,
    task_type text NOT NULL,
    object_id uuid NOT NULL,
    state integer NOT NULL DEFAULT 0,
    user_id uuid,
    state_date timestamp,
    selected_numbers text,
    UNIQUE (manproc_id, task_type, object_id)
);
