-- Mail, documents, actions, schedule and analytics queries (the typed DataSets of 039 named in
-- each CREATE TABLE). Re-runnable: scripts/db.sh applies it at each start. MailOrderDS and
-- MailAgreementDS read MailOther (document_type 4 and 3); ViewMngProcAction is a view.

CREATE TABLE IF NOT EXISTS MailIn (
    mail_id uuid,
    manproc_id uuid,
    mail_number text,
    sender text,
    sender_address text,
    document_name text,
    send_date timestamp,
    receipt_date timestamp,
    author uuid,
    contact_id uuid,
    reply_id uuid,
    type_request integer,
    type_reply integer,
    number_reply text,
    notes text,
    include_report boolean,
    include_report_other_data boolean,
    report_string text,
    has_pinned_file boolean,
    claim_id uuid,
    original_document_id uuid,
    PRIMARY KEY (mail_id)
);

CREATE TABLE IF NOT EXISTS MailOut (
    mail_id uuid,
    manproc_id uuid,
    mail_number text,
    sender text,
    document_name text,
    send_date timestamp,
    receipt_date timestamp,
    sender_address text,
    original_document_id uuid,
    is_list boolean,
    parent_id uuid,
    author uuid,
    is_return boolean,
    notes text,
    type_request integer,
    reply_id uuid,
    contact_id uuid,
    contact_data text,
    document_info text,
    delivery_date timestamp,
    reply_date timestamp,
    remember_date timestamp,
    mail_registry_id uuid,
    post_track_number text,
    transaction_id uuid,
    include_report boolean,
    report_string text,
    include_report_other_data boolean,
    has_pinned_file boolean,
    personList_json text,
    measure_report_type integer,
    russian_post_id text,
    russian_post_shipment_amount numeric,
    weight integer,
    declared_amount numeric,
    type_envelope text,
    russian_post_comment text,
    comment text,
    PRIMARY KEY (mail_id)
);

CREATE TABLE IF NOT EXISTS MailRegistry (
    registry_id uuid,
    manproc_id uuid,
    registry_number text,
    registry_name text,
    send_date timestamp,
    postoffice_code text,
    postoffice_address text,
    type_envelope text,
    type_payment text,
    type_notification text,
    no_return integer,
    notes text,
    transaction_id uuid,
    russian_post_id text,
    russian_post_batch_amount numeric,
    russian_post_batch_name text,
    PRIMARY KEY (registry_id)
);

ALTER TABLE MailRegistry ADD COLUMN IF NOT EXISTS mail_count integer;

CREATE TABLE IF NOT EXISTS MailOther (
    mail_id uuid,
    manproc_id uuid,
    mail_number text,
    document_name text,
    send_date timestamp,
    receipt_date timestamp,
    sender text,
    contact_name text,
    contact_id uuid,
    original_document_id uuid,
    document_type smallint,
    notes text,
    author uuid,
    has_pinned_file boolean,
    PRIMARY KEY (mail_id)
);

CREATE TABLE IF NOT EXISTS Document (
    document_id uuid,
    type integer,
    name text,
    template text,
    copy_file boolean,
    add_reports boolean,
    mail_type integer,
    r_name text,
    r_addr text,
    custom boolean,
    extend text,
    onblank boolean,
    blank_id uuid,
    description text,
    excluded boolean,
    ref_document_id uuid,
    checksumm text,
    elems text,
    fields text,
    PRIMARY KEY (document_id)
);

CREATE TABLE IF NOT EXISTS DocumentArchive (
    row_id uuid,
    manproc_id uuid,
    action_id uuid,
    document_id uuid,
    documentprofile_id uuid,
    date_created timestamp,
    last_updated timestamp,
    document_name text,
    type integer,
    document bytea,
    params bytea,
    zipped_data boolean,
    PRIMARY KEY (row_id)
);

CREATE TABLE IF NOT EXISTS DocumentGroupValues (
    document_id uuid,
    documentgroup_id uuid,
    PRIMARY KEY (document_id, documentgroup_id)
);

-- The groups of templates (DocumentGroupBO names 10 to 15) and the parameters of each template.
CREATE TABLE IF NOT EXISTS DocumentGroup (
    documentgroup_id uuid PRIMARY KEY,
    name text
);

CREATE TABLE IF NOT EXISTS DocumentParams (
    document_id uuid,
    param_id uuid,
    parent_id uuid,
    parent_action_id uuid
);

CREATE TABLE IF NOT EXISTS DocumentParamValues (
    manproc_id uuid,
    action_id uuid,
    document_id uuid,
    param_id uuid,
    param_value text,
    generation_date timestamp,
    PRIMARY KEY (manproc_id, action_id, document_id, param_id)
);

CREATE TABLE IF NOT EXISTS ActionList (
    action_id uuid,
    procedure_id uuid,
    name text,
    description text,
    recommendations text,
    priority integer,
    type integer,
    deadline_type integer,
    deadline_days integer,
    deadline_base text,
    PRIMARY KEY (action_id)
);
-- The text of a deadline given by description only (deadline_type 2), shown in the action form.
ALTER TABLE ActionList ADD COLUMN IF NOT EXISTS deadline_desc text;
-- An action the user added to the procedure himself (the action grid's a_custom).
ALTER TABLE ActionList ADD COLUMN IF NOT EXISTS custom boolean;

CREATE TABLE IF NOT EXISTS ActionStatus (
    manproc_id uuid,
    action_id uuid,
    done_action boolean,
    done_date timestamp,
    planned_date timestamp,
    deadline_modified boolean,
    is_hided boolean,
    document_body text,
    PRIMARY KEY (manproc_id, action_id)
);

CREATE TABLE IF NOT EXISTS ActionDocument (
    procedure_id uuid,
    action_id uuid,
    document_id uuid,
    custom boolean,
    PRIMARY KEY (procedure_id, action_id, document_id)
);

CREATE TABLE IF NOT EXISTS Appointments (
    appointment_id uuid,
    manproc_id uuid,
    debtor_id uuid,
    ref_id uuid,
    type integer,
    short_description text,
    description text,
    appointment_date timestamp,
    appointment_end_date timestamp,
    done boolean,
    is_unread boolean,
    updated_date timestamp,
    google_event_id text,
    send_to_google_calendar boolean,
    author_id uuid,
    assignee_id uuid,
    histories text,
    task_status integer,
    address text,
    PRIMARY KEY (appointment_id)
);
ALTER TABLE Appointments ADD COLUMN IF NOT EXISTS address text;

CREATE TABLE IF NOT EXISTS AnalyticsQuery (
    analytics_query_id uuid,
    user_email text,
    access integer,
    type text,
    name text,
    inn text,
    ogrn text,
    status integer,
    date_start timestamp,
    date_complete timestamp,
    cache_file text,
    query_json text,
    PRIMARY KEY (analytics_query_id)
);
-- type: the text code of TypeRequest (company, entrepreneur, person).
ALTER TABLE AnalyticsQuery ALTER COLUMN type TYPE text;
ALTER TABLE AnalyticsQuery ADD COLUMN IF NOT EXISTS code text;

-- The actions of each manager's procedure with their state (ViewMngProcActionBO); a custom action
-- only for the procedure that planned it (has its ActionStatus row).
CREATE OR REPLACE VIEW ViewMngProcAction AS
SELECT MP.manproc_id, MP.manager_id, MP.procedure_id, MP.deptor_id, A.action_id, A.name AS a_name, A.priority AS a_priority,
       S.document_body AS a_document_body, A.name, P.shortname AS p_shortname, D.name AS d_name, A.type AS status, A.type,
       A.description AS notes, A.deadline_type, A.deadline_days, A.deadline_base, S.done_action, S.done_date, S.planned_date,
       S.deadline_modified, S.is_hided, COALESCE(A.deadline_type, 0) AS a_deadline,
       COALESCE(S.deadline_modified, false) AS a_deadline_modified, COALESCE(A.deadline_desc, '') AS a_deadline_desc
FROM ManagerProcedure MP JOIN ActionList A ON A.procedure_id = MP.procedure_id
LEFT JOIN ActionStatus S ON S.manproc_id = MP.manproc_id AND S.action_id = A.action_id
LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id
LEFT JOIN Deptor D ON D.deptor_id = MP.deptor_id
WHERE NOT COALESCE(A.custom, false) OR S.manproc_id IS NOT NULL;

-- The log of the users' changes (LogsDS, LogsController; 013 reads the last change per procedure).
CREATE TABLE IF NOT EXISTS Logs (
    log_id uuid PRIMARY KEY,
    date_change timestamp,
    act_event text,
    description text,
    user_id uuid,
    manproc_id uuid,
    id_record uuid,
    name_table text,
    name_section text
);

-- The letters' flags, weight, envelope and amounts are read unguarded (MailDS and MailOutDS give new rows the
-- same defaults).
ALTER TABLE MailIn ALTER COLUMN include_report SET DEFAULT false, ALTER COLUMN include_report_other_data SET DEFAULT false;
UPDATE MailIn SET include_report = COALESCE(include_report, false), include_report_other_data = COALESCE(include_report_other_data, false)
    WHERE include_report IS NULL OR include_report_other_data IS NULL;
ALTER TABLE MailOut ALTER COLUMN is_return SET DEFAULT false, ALTER COLUMN weight SET DEFAULT 0,
    ALTER COLUMN type_envelope DROP DEFAULT, ALTER COLUMN russian_post_id DROP DEFAULT,
    ALTER COLUMN declared_amount SET DEFAULT 0, ALTER COLUMN russian_post_shipment_amount SET DEFAULT 0;
UPDATE MailOut SET is_return = COALESCE(is_return, false), weight = COALESCE(weight, 0), type_envelope = NULLIF(type_envelope, ''),
    russian_post_id = NULLIF(russian_post_id, ''), declared_amount = COALESCE(declared_amount, 0),
    russian_post_shipment_amount = COALESCE(russian_post_shipment_amount, 0)
    WHERE is_return IS NULL OR weight IS NULL OR type_envelope = '' OR russian_post_id = '' OR declared_amount IS NULL
    OR russian_post_shipment_amount IS NULL;

-- The sum of an agreement (MailAgreementDS, the agreements' list).
ALTER TABLE MailOther ADD COLUMN IF NOT EXISTS summ numeric;
