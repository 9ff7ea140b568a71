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
-- new rows the same values. A contact of no type is "Иное".
ALTER TABLE Contact ALTER COLUMN type_id SET DEFAULT '0000001a-0000-0000-0000-000000000000';
ALTER TABLE Contact ALTER COLUMN post_index SET DEFAULT '';
ALTER TABLE Contact ALTER COLUMN region1 SET DEFAULT '';
ALTER TABLE Contact ALTER COLUMN city SET DEFAULT '';
ALTER TABLE Contact ALTER COLUMN a_address SET DEFAULT '';
UPDATE Contact SET type_id = '0000001a-0000-0000-0000-000000000000' WHERE type_id IS NULL;
UPDATE Contact SET post_index = '' WHERE post_index IS NULL;
UPDATE Contact SET region1 = '' WHERE region1 IS NULL;
UPDATE Contact SET city = '' WHERE city IS NULL;
UPDATE Contact SET a_address = '' WHERE a_address IS NULL;
-- The import of persons adds the passport's issuer to what passport_given holds.
ALTER TABLE Contact ALTER COLUMN passport_given SET DEFAULT '';

-- Columns the screens read unguarded get a value in every row (ManagerProcedureDS and DeptorDS
-- give new rows the same defaults, and an emptied field takes it). A procedure without a project group is in the default one.
ALTER TABLE ManagerProcedure ALTER COLUMN appeals SET DEFAULT '', ALTER COLUMN measure SET DEFAULT '', ALTER COLUMN closed SET DEFAULT false,
    ALTER COLUMN mask_mail_in SET DEFAULT '', ALTER COLUMN mask_mail_out SET DEFAULT '',
    ALTER COLUMN project_group_id SET DEFAULT '5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01';
UPDATE ManagerProcedure SET appeals = COALESCE(appeals, ''), measure = COALESCE(measure, ''), closed = COALESCE(closed, false),
    mask_mail_in = COALESCE(mask_mail_in, ''), mask_mail_out = COALESCE(mask_mail_out, ''),
    project_group_id = COALESCE(project_group_id, '5d3c1f0e-8a51-4c36-9b1e-0f6a2c7d4e01')
    WHERE appeals IS NULL OR measure IS NULL OR closed IS NULL OR mask_mail_in IS NULL OR mask_mail_out IS NULL OR project_group_id IS NULL;
ALTER TABLE Deptor ALTER COLUMN sex SET DEFAULT 0, ALTER COLUMN is_employable SET DEFAULT false,
    ALTER COLUMN is_pensioner SET DEFAULT false, ALTER COLUMN previous_fio_list SET DEFAULT '';
UPDATE Deptor SET sex = COALESCE(sex, 0), is_employable = COALESCE(is_employable, false), is_pensioner = COALESCE(is_pensioner, false),
    previous_fio_list = COALESCE(previous_fio_list, '')
    WHERE sex IS NULL OR is_employable IS NULL OR is_pensioner IS NULL OR previous_fio_list IS NULL;

-- The debtor's registration numbers in the social insurance and pension funds (the debtor card).
ALTER TABLE Deptor ADD COLUMN IF NOT EXISTS fss_reg text, ADD COLUMN IF NOT EXISTS pfr_reg text;

-- The auction and report exports (DeptorExporter) read these texts unguarded: never NULL.
ALTER TABLE Contact ALTER COLUMN phone_code SET DEFAULT '', ALTER COLUMN phone SET DEFAULT '',
    ALTER COLUMN celphone SET DEFAULT '', ALTER COLUMN fax SET DEFAULT '', ALTER COLUMN inn SET DEFAULT '',
    ALTER COLUMN kpp SET DEFAULT '', ALTER COLUMN ogrn SET DEFAULT '';
UPDATE Contact SET phone_code = COALESCE(phone_code, ''), phone = COALESCE(phone, ''),
    celphone = COALESCE(celphone, ''), fax = COALESCE(fax, ''), inn = COALESCE(inn, ''), kpp = COALESCE(kpp, ''),
    ogrn = COALESCE(ogrn, '')
    WHERE phone_code IS NULL OR phone IS NULL OR celphone IS NULL OR fax IS NULL OR inn IS NULL OR kpp IS NULL OR
    ogrn IS NULL;
ALTER TABLE Deptor ALTER COLUMN phone_code SET DEFAULT '', ALTER COLUMN phone SET DEFAULT '',
    ALTER COLUMN celphone SET DEFAULT '', ALTER COLUMN fax SET DEFAULT '', ALTER COLUMN inn SET DEFAULT '',
    ALTER COLUMN kpp SET DEFAULT '', ALTER COLUMN ogrn SET DEFAULT '', ALTER COLUMN post_index SET DEFAULT '',
    ALTER COLUMN region1 SET DEFAULT '', ALTER COLUMN city SET DEFAULT '', ALTER COLUMN a_address SET DEFAULT '',
    ALTER COLUMN post_index2 SET DEFAULT '', ALTER COLUMN region2 SET DEFAULT '', ALTER COLUMN city2 SET DEFAULT '',
    ALTER COLUMN a_address2 SET DEFAULT '', ALTER COLUMN account SET DEFAULT '';
UPDATE Deptor SET phone_code = COALESCE(phone_code, ''), phone = COALESCE(phone, ''),
    celphone = COALESCE(celphone, ''), fax = COALESCE(fax, ''), inn = COALESCE(inn, ''), kpp = COALESCE(kpp, ''),
    ogrn = COALESCE(ogrn, ''), post_index = COALESCE(post_index, ''), region1 = COALESCE(region1, ''),
    city = COALESCE(city, ''), a_address = COALESCE(a_address, ''), post_index2 = COALESCE(post_index2, ''),
    region2 = COALESCE(region2, ''), city2 = COALESCE(city2, ''), a_address2 = COALESCE(a_address2, ''),
    account = COALESCE(account, '')
    WHERE phone_code IS NULL OR phone IS NULL OR celphone IS NULL OR fax IS NULL OR inn IS NULL OR kpp IS NULL OR
    ogrn IS NULL OR post_index IS NULL OR region1 IS NULL OR city IS NULL OR a_address IS NULL OR
    post_index2 IS NULL OR region2 IS NULL OR city2 IS NULL OR a_address2 IS NULL OR account IS NULL;
-- The EFRSB messages (002's Efir) send the debtor's full name, OKPO and category as stored, and a citizen's card
-- joins the name's parts and reads the page's data (spouses, dependents, incomes) from json: never NULL, json the empty
-- model. A full name not stored is the name (as the report reads it); DeptorDS gives new rows ''.
ALTER TABLE Deptor ALTER COLUMN okpo SET DEFAULT '', ALTER COLUMN category SET DEFAULT '',
    ALTER COLUMN last_name SET DEFAULT '', ALTER COLUMN first_name SET DEFAULT '', ALTER COLUMN middle_name SET DEFAULT '',
    ALTER COLUMN json SET DEFAULT '{"spouses":[],"dependents":[],"incomes":[]}';
UPDATE Deptor SET fullname = COALESCE(fullname, name, ''), okpo = COALESCE(okpo, ''), category = COALESCE(category, ''),
    last_name = COALESCE(last_name, ''), first_name = COALESCE(first_name, ''), middle_name = COALESCE(middle_name, ''),
    json = COALESCE(json, '{"spouses":[],"dependents":[],"incomes":[]}')
    WHERE fullname IS NULL OR okpo IS NULL OR category IS NULL OR last_name IS NULL OR first_name IS NULL OR
    middle_name IS NULL OR json IS NULL;
-- What the claim card's mapper (010's CreditorContactMapper), the meetings' lists (003's JsonDBFactory) and the
-- contacts' export read of a contact unguarded: the name parts, the director, the postal address, the passport and
-- the bank's details. ContactDS gives new rows the same values.
ALTER TABLE Contact ALTER COLUMN lastname SET DEFAULT '', ALTER COLUMN firstname SET DEFAULT '',
    ALTER COLUMN middlename SET DEFAULT '', ALTER COLUMN director SET DEFAULT '', ALTER COLUMN post_index2 SET DEFAULT '',
    ALTER COLUMN region2 SET DEFAULT '', ALTER COLUMN city2 SET DEFAULT '', ALTER COLUMN a_address2 SET DEFAULT '',
    ALTER COLUMN bank_name SET DEFAULT '', ALTER COLUMN bank_bik SET DEFAULT '', ALTER COLUMN bank_korrschet SET DEFAULT '',
    ALTER COLUMN bank_schet SET DEFAULT '', ALTER COLUMN bank_branch_name SET DEFAULT '', ALTER COLUMN bank_requisites SET DEFAULT '',
    ALTER COLUMN bank_is_structured SET DEFAULT false, ALTER COLUMN passport_series SET DEFAULT '',
    ALTER COLUMN passport_number SET DEFAULT '';
UPDATE Contact SET lastname = COALESCE(lastname, ''), firstname = COALESCE(firstname, ''), middlename = COALESCE(middlename, ''),
    director = COALESCE(director, ''), post_index2 = COALESCE(post_index2, ''), region2 = COALESCE(region2, ''),
    city2 = COALESCE(city2, ''), a_address2 = COALESCE(a_address2, ''), bank_name = COALESCE(bank_name, ''),
    bank_bik = COALESCE(bank_bik, ''), bank_korrschet = COALESCE(bank_korrschet, ''), bank_schet = COALESCE(bank_schet, ''),
    bank_branch_name = COALESCE(bank_branch_name, ''), bank_requisites = COALESCE(bank_requisites, ''),
    bank_is_structured = COALESCE(bank_is_structured, false), passport_series = COALESCE(passport_series, ''),
    passport_number = COALESCE(passport_number, '')
    WHERE lastname IS NULL OR firstname IS NULL OR middlename IS NULL OR director IS NULL OR post_index2 IS NULL OR
    region2 IS NULL OR city2 IS NULL OR a_address2 IS NULL OR bank_name IS NULL OR bank_bik IS NULL OR
    bank_korrschet IS NULL OR bank_schet IS NULL OR bank_branch_name IS NULL OR bank_requisites IS NULL OR
    bank_is_structured IS NULL OR passport_series IS NULL OR passport_number IS NULL;
ALTER TABLE ManagerProcedure ALTER COLUMN verdict_id SET DEFAULT '';
UPDATE ManagerProcedure SET verdict_id = COALESCE(verdict_id, '') WHERE verdict_id IS NULL;
