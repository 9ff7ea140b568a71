-- Procedures, debtors, contacts and what hangs on them (the typed DataSets of 039 named in each
-- CREATE TABLE). Re-runnable: scripts/db.sh applies it at each start. Seeds only the fixed lists
-- the code names by number (DBCommon.GetGuid): procedure types and contact types.

CREATE TABLE IF NOT EXISTS ManagerProcedure (
    manproc_id uuid,
    manager_id uuid,
    procedure_id uuid,
    deptor_id uuid,
    contact_id uuid,
    judge_id uuid,
    judge_name text,
    declarant_id uuid,
    declarant_name text,
    declaration_date timestamp,
    newspaper_contact_id uuid,
    newspaper_no text,
    poster_no text,
    owner_contact_id uuid,
    rosreestr_id uuid,
    open_proc_court_doc_id uuid,
    verdict_id text,
    verdict_def_id text,
    procedure_start timestamp,
    procedure_finish timestamp,
    procedure_continue timestamp,
    procedure_continue_history_json text,
    closed boolean,
    assembly_date timestamp,
    assembly_builder_date timestamp,
    assembly_id uuid,
    builder_assembly_id uuid,
    comm_assembly_id uuid,
    worker_assembly_id uuid,
    assigned_manager_date timestamp,
    assigned_manager_resolute timestamp,
    proc_start_resolute timestamp,
    appointFoundation boolean,
    beginFoundation boolean,
    fedresurs_date timestamp,
    fedresurs_number text,
    fedresurs_message_json text,
    publication_date timestamp,
    next_session_date timestamp,
    registryclose_date timestamp,
    managerfee numeric,
    managerfee_date timestamp,
    measure text,
    subsidiary text,
    mask_mail_in text,
    mask_mail_out text,
    json_biddings text,
    deal_json text,
    registry_report_data text,
    estimate_data text,
    inventory_data text,
    description text,
    notes text,
    project_group_id uuid,
    rd_plan_is_approved boolean,
    appeals text,
    ensurence_dop_name text,
    ensurence_dop_number text,
    switch_date timestamp,
    close_date timestamp,
    PRIMARY KEY (manproc_id)
);
-- The screens read the closed flag of every procedure unguarded (the action log's list of procedures).
ALTER TABLE ManagerProcedure ALTER COLUMN closed SET DEFAULT false;

CREATE TABLE IF NOT EXISTS ManagerProcedureTeam (
    team_id uuid,
    manproc_id uuid,
    contact_id uuid,
    queue integer,
    is_create_cur_claim boolean,
    accreditation text,
    additional_contract text,
    amount numeric,
    description text,
    expiration_date timestamp,
    expiration_desc text,
    founding_source text,
    payment_type text,
    starting_date timestamp,
    PRIMARY KEY (team_id)
);
ALTER TABLE ManagerProcedureTeam ADD COLUMN IF NOT EXISTS is_organization boolean, ADD COLUMN IF NOT EXISTS regularity integer,
    ADD COLUMN IF NOT EXISTS contract text, ADD COLUMN IF NOT EXISTS doc_kind text, ADD COLUMN IF NOT EXISTS doc_number text,
    ADD COLUMN IF NOT EXISTS doc_date timestamp, ADD COLUMN IF NOT EXISTS expiration_type integer, ADD COLUMN IF NOT EXISTS category_id uuid;

CREATE TABLE IF NOT EXISTS ProcedureList (
    procedure_id uuid,
    parent_id uuid,
    name text,
    shortname text,
    readablename text,
    managertitle text,
    padezh_name text,
    padezh_managertitle text,
    PRIMARY KEY (procedure_id)
);
-- custom: a procedure type the user made from a standard one (its parent_id).
ALTER TABLE ProcedureList ADD COLUMN IF NOT EXISTS custom boolean NOT NULL DEFAULT false;


CREATE TABLE IF NOT EXISTS Deptor (
    deptor_id uuid,
    manager_id uuid,
    name text,
    fullname text,
    last_name text,
    first_name text,
    middle_name text,
    sex integer,
    manager_lastname text,
    manager_firstname text,
    manager_middlename text,
    category text,
    activity text,
    employer text,
    inn text,
    kpp text,
    ogrn text,
    okpo text,
    okved text,
    snils text,
    phone_code text,
    phone text,
    fax text,
    email text,
    celphone text,
    post_index text,
    region1 text,
    city text,
    a_address text,
    post_index2 text,
    region2 text,
    city2 text,
    a_address2 text,
    id_region integer,
    id_region_fact integer,
    date_birth timestamp,
    place_birth text,
    passport_series text,
    passport_number text,
    passport_given text,
    previous_fio_list text,
    previous_passport_info text,
    json text,
    is_employable boolean,
    is_pensioner boolean,
    use_fact_region_for_living_wage boolean,
    territoryfactor double precision,
    date_dismissal_workers timestamp,
    account_contact_id uuid,
    ifns_id uuid,
    closed boolean,
    PRIMARY KEY (deptor_id)
);
ALTER TABLE Deptor ADD COLUMN IF NOT EXISTS egrulexclusionnumber text, ADD COLUMN IF NOT EXISTS egrulexclusiondate timestamp,
    ADD COLUMN IF NOT EXISTS account text, ADD COLUMN IF NOT EXISTS manager_type integer, ADD COLUMN IF NOT EXISTS securitylevel integer;
ALTER TABLE Deptor ADD COLUMN IF NOT EXISTS passport_code text, ADD COLUMN IF NOT EXISTS passport_date timestamp;

CREATE TABLE IF NOT EXISTS Contact (
    contact_id uuid,
    type_id uuid,
    lastname text,
    firstname text,
    middlename text,
    shortname text,
    inn text,
    kpp text,
    ogrn text,
    director text,
    phone_code text,
    phone text,
    fax text,
    celphone text,
    email text,
    description text,
    post_index text,
    region1 text,
    city text,
    a_address text,
    country text,
    post_index2 text,
    region2 text,
    city2 text,
    a_address2 text,
    country2 text,
    id_region integer,
    id_region_postal integer,
    fulladdress text,
    bank_name text,
    bank_bik text,
    bank_korrschet text,
    bank_schet text,
    bank_licschet text,
    bank_branch_name text,
    bank_requisites text,
    bank_is_structured boolean,
    account_contact_id uuid,
    passport_id uuid,
    passport_series text,
    passport_number text,
    passport_given text,
    author uuid,
    PRIMARY KEY (contact_id)
);

CREATE TABLE IF NOT EXISTS ContactType (
    type_id uuid,
    name text,
    bank boolean,
    tax boolean,
    PRIMARY KEY (type_id)
);

CREATE TABLE IF NOT EXISTS Worker (
    worker_id uuid,
    deptor_id uuid,
    contact_id uuid,
    fired boolean,
    date_fired timestamp,
    author uuid,
    snils text,
    position text,
    sex boolean,
    order_date timestamp,
    date_notification timestamp,
    PRIMARY KEY (worker_id)
);
ALTER TABLE Worker ADD COLUMN IF NOT EXISTS snils text, ADD COLUMN IF NOT EXISTS position text, ADD COLUMN IF NOT EXISTS sex boolean,
    ADD COLUMN IF NOT EXISTS order_date timestamp, ADD COLUMN IF NOT EXISTS date_notification timestamp;

CREATE TABLE IF NOT EXISTS CourtDocuments (
    id uuid,
    manproc_id uuid,
    file_path text,
    in_file_storage boolean,
    name text,
    type text,
    publish_date timestamp,
    casebook_id uuid,
    PRIMARY KEY (id)
);

CREATE TABLE IF NOT EXISTS Prosecution (
    prosecution_id integer,
    manproc_id uuid,
    control_person_id integer,
    PRIMARY KEY (prosecution_id)
);

CREATE TABLE IF NOT EXISTS Violation (
    violation_id integer,
    manproc_id uuid,
    PRIMARY KEY (violation_id)
);

CREATE TABLE IF NOT EXISTS ProsecutionViolation (
    prosecution_id integer,
    violation_id integer,
    PRIMARY KEY (prosecution_id,violation_id)
);

CREATE TABLE IF NOT EXISTS ControlPerson (
    control_person_id integer,
    manproc_id uuid,
    PRIMARY KEY (control_person_id)
);

CREATE TABLE IF NOT EXISTS DebtorBankCard (
    bank_card_id uuid,
    debtor_id uuid,
    account_num text,
    bank_name text,
    bank_address text,
    card_num text,
    card_exp_date text,
    card_status text,
    is_virtual boolean,
    status_changed_date timestamp,
    transfer_date timestamp,
    comments text,
    PRIMARY KEY (bank_card_id)
);
DO $$ BEGIN
    IF EXISTS (SELECT 1 FROM information_schema.columns WHERE lower(table_name) = 'debtorbankcard' AND column_name = 'deptor_id') THEN
        ALTER TABLE DebtorBankCard RENAME COLUMN deptor_id TO debtor_id;
    END IF;
END $$;

CREATE TABLE IF NOT EXISTS Params (
    param_id uuid,
    document_id uuid,
    name text,
    datasource text,
    dataname text,
    type text,
    visible boolean,
    parent_id uuid,
    parent_action_id uuid,
    PRIMARY KEY (param_id)
);

CREATE TABLE IF NOT EXISTS Header (
    manager_id uuid,
    document_id uuid,
    name text,
    dont_use_logo boolean,
    logo text,
    logo_image bytea,
    logo_zoom integer,
    logo_width integer,
    logo_height integer,
    PRIMARY KEY (manager_id)
);

CREATE TABLE IF NOT EXISTS DataExchange (
    manproc_id uuid,
    is_use_access_available boolean,
    is_use_data_mart boolean,
    is_use_data_mart_km boolean,
    is_use_data_mart_report boolean,
    is_use_data_mart_rtt boolean,
    send_km_for_bidding boolean,
    outcome_source_type integer,
    PRIMARY KEY (manproc_id)
);
ALTER TABLE DataExchange ADD COLUMN IF NOT EXISTS date_exchange_finish timestamp;

CREATE TABLE IF NOT EXISTS ManagerDataExchange (
    manager_id uuid,
    is_accept_access boolean,
    is_accept_data_mart boolean,
    PRIMARY KEY (manager_id)
);

CREATE TABLE IF NOT EXISTS DataExchangeLog (
    data_exchange_log_id uuid,
    user_id uuid,
    start_date timestamp,
    finish_date timestamp,
    description text,
    filepath text,
    is_started_by_timer boolean,
    PRIMARY KEY (data_exchange_log_id)
);
CREATE TABLE IF NOT EXISTS ManagerDeptor (
    manager_id uuid,
    deptor_id uuid,
    PRIMARY KEY (manager_id, deptor_id)
);

CREATE TABLE IF NOT EXISTS DeptorContacts (
    deptor_id uuid,
    contact_id uuid,
    PRIMARY KEY (deptor_id, contact_id)
);

CREATE TABLE IF NOT EXISTS UserProcedure (
    user_id uuid,
    manproc_id uuid,
    PRIMARY KEY (user_id, manproc_id)
);

CREATE TABLE IF NOT EXISTS SystemTable (
    name text PRIMARY KEY,
    value text
);
-- The version of the schema (013's DBUpdateController.GetDBVersion): the newest one its updates know.
INSERT INTO SystemTable (name, value) VALUES ('VERSION', '6.400.3') ON CONFLICT (name) DO NOTHING;

-- Procedure types (DBCommon.ManagerProcedureType): id = GetGuid(n), n in the first group.
INSERT INTO ProcedureList (procedure_id, name, shortname, readablename, managertitle) VALUES
    ('00000004-0000-0000-0000-000000000000', 'Финансовое оздоровление', 'ФО', 'финансовое оздоровление', 'Административный управляющий'),
    ('00000005-0000-0000-0000-000000000000', 'Наблюдение', 'Н', 'наблюдение', 'Временный управляющий'),
    ('00000006-0000-0000-0000-000000000000', 'Конкурсное производство', 'КП', 'конкурсное производство', 'Конкурсный управляющий'),
    ('00000007-0000-0000-0000-000000000000', 'Внешнее управление', 'ВУ', 'внешнее управление', 'Внешний управляющий'),
    ('00000008-0000-0000-0000-000000000000', 'Отсутствующий должник', 'ОД', 'банкротство отсутствующего должника', 'Конкурсный управляющий'),
    ('00000009-0000-0000-0000-000000000000', 'Реструктуризация долгов', 'РД', 'реструктуризация долгов гражданина', 'Финансовый управляющий'),
    ('0000000a-0000-0000-0000-000000000000', 'Реализация имущества', 'РИ', 'реализация имущества гражданина', 'Финансовый управляющий'),
    ('0000000b-0000-0000-0000-000000000000', 'Внесудебное банкротство', 'ВБ', 'внесудебное банкротство гражданина', 'Финансовый управляющий')
ON CONFLICT DO NOTHING;

-- Contact types (DBCommon.ContactType): id = GetGuid(n); bank and tax mark the bank and the tax office.
INSERT INTO ContactType (type_id, name, bank, tax) VALUES
    ('00000001-0000-0000-0000-000000000000', 'Физическое лицо', false, false),
    ('00000002-0000-0000-0000-000000000000', 'Юридическое лицо', false, false),
    ('00000003-0000-0000-0000-000000000000', 'Банк, финансово-кредитное учреждение', true, false),
    ('00000004-0000-0000-0000-000000000000', 'Суд', false, false),
    ('00000005-0000-0000-0000-000000000000', 'Саморегулируемая организация', false, false),
    ('00000016-0000-0000-0000-000000000000', 'Получатель', false, false),
    ('00000018-0000-0000-0000-000000000000', 'Росреестр', false, false),
    ('0000001a-0000-0000-0000-000000000000', 'Иное', false, false),
    ('0000001b-0000-0000-0000-000000000000', 'Налоговая инспекция', false, true),
    ('0000001c-0000-0000-0000-000000000000', 'Печатное издание', false, false)
ON CONFLICT DO NOTHING;

-- The person's sex (ContactDS.sex: true a man), set by the import of creditors.
ALTER TABLE Contact ADD COLUMN IF NOT EXISTS sex boolean;
-- What the contacts' export and import read unguarded (ContactExport: the type and the address); ContactDS gives
-- new rows the same type. A contact of no type is "Иное". An empty address is NULL (a typed row reads it as '').
ALTER TABLE Contact ALTER COLUMN type_id SET DEFAULT '0000001a-0000-0000-0000-000000000000';
ALTER TABLE Contact ALTER COLUMN post_index DROP DEFAULT;
ALTER TABLE Contact ALTER COLUMN region1 DROP DEFAULT;
ALTER TABLE Contact ALTER COLUMN city DROP DEFAULT;
ALTER TABLE Contact ALTER COLUMN a_address DROP DEFAULT;
UPDATE Contact SET type_id = '0000001a-0000-0000-0000-000000000000' WHERE type_id IS NULL;
UPDATE Contact SET post_index = NULL WHERE post_index = '';
UPDATE Contact SET region1 = NULL WHERE region1 = '';
UPDATE Contact SET city = NULL WHERE city = '';
UPDATE Contact SET a_address = NULL WHERE a_address = '';
-- The import of persons adds the passport's issuer to what passport_given holds.
ALTER TABLE Contact ALTER COLUMN passport_given DROP DEFAULT;

-- Columns the screens read unguarded get a value in every row (ManagerProcedureDS and DeptorDS
-- give new rows the same defaults, and an emptied field takes it); the texts they test for NULL stay NULL when empty. A procedure without a project group is in the default one.
ALTER TABLE ManagerProcedure ALTER COLUMN appeals SET DEFAULT '', ALTER COLUMN measure DROP DEFAULT, ALTER COLUMN closed SET DEFAULT false,
    ALTER COLUMN mask_mail_in DROP DEFAULT, ALTER COLUMN mask_mail_out DROP DEFAULT,
    ALTER COLUMN project_group_id SET DEFAULT '5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01';
UPDATE ManagerProcedure SET appeals = COALESCE(appeals, ''), measure = NULLIF(measure, ''), closed = COALESCE(closed, false),
    mask_mail_in = NULLIF(mask_mail_in, ''), mask_mail_out = NULLIF(mask_mail_out, ''),
    project_group_id = COALESCE(project_group_id, '5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01')
    WHERE appeals IS NULL OR measure = '' OR closed IS NULL OR mask_mail_in = '' OR mask_mail_out = '' OR project_group_id IS NULL;
ALTER TABLE Deptor ALTER COLUMN sex SET DEFAULT 0, ALTER COLUMN is_employable SET DEFAULT false,
    ALTER COLUMN is_pensioner SET DEFAULT false, ALTER COLUMN previous_fio_list DROP DEFAULT;
UPDATE Deptor SET sex = COALESCE(sex, 0), is_employable = COALESCE(is_employable, false), is_pensioner = COALESCE(is_pensioner, false),
    previous_fio_list = NULLIF(previous_fio_list, '')
    WHERE sex IS NULL OR is_employable IS NULL OR is_pensioner IS NULL OR previous_fio_list = '';

-- The debtor's registration numbers in the social insurance and pension funds (the debtor card).
ALTER TABLE Deptor ADD COLUMN IF NOT EXISTS fss_reg text, ADD COLUMN IF NOT EXISTS pfr_reg text;

-- The auction and report exports (DeptorExporter) read these texts unguarded (a typed row reads NULL as ''); the screens
-- test them for NULL, so an empty one is NULL.
ALTER TABLE Contact ALTER COLUMN phone_code DROP DEFAULT, ALTER COLUMN phone DROP DEFAULT,
    ALTER COLUMN celphone DROP DEFAULT, ALTER COLUMN fax DROP DEFAULT, ALTER COLUMN inn DROP DEFAULT,
    ALTER COLUMN kpp DROP DEFAULT, ALTER COLUMN ogrn DROP DEFAULT;
UPDATE Contact SET phone_code = NULLIF(phone_code, ''), phone = NULLIF(phone, ''),
    celphone = NULLIF(celphone, ''), fax = NULLIF(fax, ''), inn = NULLIF(inn, ''), kpp = NULLIF(kpp, ''),
    ogrn = NULLIF(ogrn, '')
    WHERE phone_code = '' OR phone = '' OR celphone = '' OR fax = '' OR inn = '' OR kpp = '' OR
    ogrn = '';
ALTER TABLE Deptor ALTER COLUMN phone_code DROP DEFAULT, ALTER COLUMN phone DROP DEFAULT,
    ALTER COLUMN celphone DROP DEFAULT, ALTER COLUMN fax DROP DEFAULT, ALTER COLUMN inn DROP DEFAULT,
    ALTER COLUMN kpp DROP DEFAULT, ALTER COLUMN ogrn DROP DEFAULT, ALTER COLUMN post_index DROP DEFAULT,
    ALTER COLUMN region1 DROP DEFAULT, ALTER COLUMN city DROP DEFAULT, ALTER COLUMN a_address DROP DEFAULT,
    ALTER COLUMN post_index2 DROP DEFAULT, ALTER COLUMN region2 DROP DEFAULT, ALTER COLUMN city2 DROP DEFAULT,
    ALTER COLUMN a_address2 DROP DEFAULT, ALTER COLUMN account DROP DEFAULT;
UPDATE Deptor SET phone_code = NULLIF(phone_code, ''), phone = NULLIF(phone, ''),
    celphone = NULLIF(celphone, ''), fax = NULLIF(fax, ''), inn = NULLIF(inn, ''), kpp = NULLIF(kpp, ''),
    ogrn = NULLIF(ogrn, ''), post_index = NULLIF(post_index, ''), region1 = NULLIF(region1, ''),
    city = NULLIF(city, ''), a_address = NULLIF(a_address, ''), post_index2 = NULLIF(post_index2, ''),
    region2 = NULLIF(region2, ''), city2 = NULLIF(city2, ''), a_address2 = NULLIF(a_address2, ''),
    account = NULLIF(account, '')
    WHERE phone_code = '' OR phone = '' OR celphone = '' OR fax = '' OR inn = '' OR kpp = '' OR
    ogrn = '' OR post_index = '' OR region1 = '' OR city = '' OR a_address = '' OR
    post_index2 = '' OR region2 = '' OR city2 = '' OR a_address2 = '' OR account = '';
-- The EFRSB messages (002's Efir) send the debtor's full name, OKPO and category as stored, and a citizen's card
-- joins the name's parts and reads the page's data (spouses, dependents, incomes) from json: json the empty model, the
-- texts (tested for NULL elsewhere) NULL when empty. A full name not stored is the name (as the report reads it).
ALTER TABLE Deptor ALTER COLUMN okpo DROP DEFAULT, ALTER COLUMN category DROP DEFAULT,
    ALTER COLUMN last_name DROP DEFAULT, ALTER COLUMN first_name DROP DEFAULT, ALTER COLUMN middle_name DROP DEFAULT,
    ALTER COLUMN json SET DEFAULT '{"spouses":[],"dependents":[],"incomes":[]}';
UPDATE Deptor SET fullname = COALESCE(NULLIF(fullname, ''), name), okpo = NULLIF(okpo, ''), category = NULLIF(category, ''),
    last_name = NULLIF(last_name, ''), first_name = NULLIF(first_name, ''), middle_name = NULLIF(middle_name, ''),
    json = COALESCE(json, '{"spouses":[],"dependents":[],"incomes":[]}')
    WHERE fullname IS NULL OR fullname = '' OR okpo = '' OR category = '' OR last_name = '' OR first_name = '' OR
    middle_name = '' OR json IS NULL;
-- What the claim card's mapper (010's CreditorContactMapper), the meetings' lists (003's JsonDBFactory) and the
-- contacts' export read of a contact unguarded: the name parts, the director, the postal address, the passport and
-- the bank's details: a typed row reads them as '' when NULL, and as the screens test them for NULL, an empty one is NULL.
ALTER TABLE Contact ALTER COLUMN lastname DROP DEFAULT, ALTER COLUMN firstname DROP DEFAULT,
    ALTER COLUMN middlename DROP DEFAULT, ALTER COLUMN director DROP DEFAULT, ALTER COLUMN post_index2 DROP DEFAULT,
    ALTER COLUMN region2 DROP DEFAULT, ALTER COLUMN city2 DROP DEFAULT, ALTER COLUMN a_address2 DROP DEFAULT,
    ALTER COLUMN bank_name DROP DEFAULT, ALTER COLUMN bank_bik DROP DEFAULT, ALTER COLUMN bank_korrschet DROP DEFAULT,
    ALTER COLUMN bank_schet DROP DEFAULT, ALTER COLUMN bank_branch_name DROP DEFAULT, ALTER COLUMN bank_requisites DROP DEFAULT,
    ALTER COLUMN bank_is_structured SET DEFAULT false, ALTER COLUMN passport_series DROP DEFAULT,
    ALTER COLUMN passport_number DROP DEFAULT;
UPDATE Contact SET lastname = NULLIF(lastname, ''), firstname = NULLIF(firstname, ''), middlename = NULLIF(middlename, ''),
    director = NULLIF(director, ''), post_index2 = NULLIF(post_index2, ''), region2 = NULLIF(region2, ''),
    city2 = NULLIF(city2, ''), a_address2 = NULLIF(a_address2, ''), bank_name = NULLIF(bank_name, ''),
    bank_bik = NULLIF(bank_bik, ''), bank_korrschet = NULLIF(bank_korrschet, ''), bank_schet = NULLIF(bank_schet, ''),
    bank_branch_name = NULLIF(bank_branch_name, ''), bank_requisites = NULLIF(bank_requisites, ''),
    bank_is_structured = COALESCE(bank_is_structured, false), passport_series = NULLIF(passport_series, ''),
    passport_number = NULLIF(passport_number, '')
    WHERE lastname = '' OR firstname = '' OR middlename = '' OR director = '' OR post_index2 = '' OR
    region2 = '' OR city2 = '' OR a_address2 = '' OR bank_name = '' OR bank_bik = '' OR
    bank_korrschet = '' OR bank_schet = '' OR bank_branch_name = '' OR bank_requisites = '' OR
    bank_is_structured IS NULL OR passport_series = '' OR passport_number = '';
ALTER TABLE ManagerProcedure ALTER COLUMN verdict_id DROP DEFAULT;
UPDATE ManagerProcedure SET verdict_id = NULLIF(verdict_id, '') WHERE verdict_id = '';
