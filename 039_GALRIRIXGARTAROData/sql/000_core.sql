-- The core of the program's schema: the managers (arbitration managers) and the users who log in
-- for them. Re-runnable: scripts/db.sh applies every part's sql/*.sql at each start.
-- The columns follow the typed DataSets of 039 (ManagerDS, UserDS); a later column is added
-- with ALTER TABLE ... ADD COLUMN IF NOT EXISTS.

CREATE TABLE IF NOT EXISTS Manager (
    manager_id uuid PRIMARY KEY,
    lastname text,
    firstname text,
    middlename text,
    sex boolean,
    inn text,
    snils text,
    email text,
    phone text,
    celphone text,
    fax text,
    a_index text,
    a_region text,
    a_city text,
    a_address text,
    h_index text,
    h_region text,
    h_city text,
    h_address text,
    h_address_json text,
    c_address text,
    corresp_address_json text,
    default_post_address integer,
    memberof text,
    shortsro text,
    member_no text,
    sro_address text,
    sro_address_json text,
    sro_inn text,
    sro_ogrn text,
    diploma_number text,
    ensurence_name text,
    ensurence_number text,
    insurance_json text,
    passport_series text,
    passport_number text,
    passport_given text,
    efir_login text,
    efir_pswd text,
    efir_regnum text,
    analitics_login text,
    analitics_pswd text,
    arbitr_login text,
    arbitr_pass text,
    rsit_login text,
    rsit_password text,
    russian_post_login text,
    russian_post_password text,
    russian_post_token text,
    bankrotech_domain text,
    bankrotech_email text,
    bankrotech_password text,
    need_account_register boolean,
    reception_time_begin timestamp,
    reception_time_end timestamp,
    filestorage text,
    deptor_info text,
    deptor_check_sum text,
    foto_image bytea,
    sign_image bytea
);

CREATE TABLE IF NOT EXISTS UserList (
    user_id uuid PRIMARY KEY,
    manager_id uuid REFERENCES Manager (manager_id) ON DELETE CASCADE,
    login text NOT NULL,
    password text,
    fullname text,
    accesslevel integer,
    club_au_login text,
    club_au_password text,
    club_au_auto_login boolean,
    club_au_is_opened boolean,
    data_exchange_settings text,
    data_exchange_finish timestamp,
    open_create_form_claim boolean
);
CREATE INDEX IF NOT EXISTS userlist_manager_id ON UserList (manager_id);

-- The user's own settings (the account summary filter, the schedule of the data exchange, the
-- living-wage exclusion, whether a new claim's form opens).
ALTER TABLE UserList ADD COLUMN IF NOT EXISTS open_create_form_claim_cur boolean DEFAULT false;
ALTER TABLE UserList ADD COLUMN IF NOT EXISTS account_summary_settings text;
ALTER TABLE UserList ADD COLUMN IF NOT EXISTS scheduller_options text;
ALTER TABLE UserList ADD COLUMN IF NOT EXISTS settings_auto_exclude_living_wage smallint;

-- The news of the program shown in the messages (NewsDS).
CREATE TABLE IF NOT EXISTS News (
    news_id uuid PRIMARY KEY,
    title text,
    text text,
    news_date timestamp
);

-- The Russian Post account's fields are read unguarded (RussianPostService): never NULL.
ALTER TABLE Manager ALTER COLUMN russian_post_login SET DEFAULT '', ALTER COLUMN russian_post_password SET DEFAULT '',
    ALTER COLUMN russian_post_token SET DEFAULT '';
UPDATE Manager SET russian_post_login = COALESCE(russian_post_login, ''), russian_post_password = COALESCE(russian_post_password, ''),
    russian_post_token = COALESCE(russian_post_token, '')
    WHERE russian_post_login IS NULL OR russian_post_password IS NULL OR russian_post_token IS NULL;

-- The auction and report exports (DeptorExporter) read these texts unguarded: never NULL.
ALTER TABLE Manager ALTER COLUMN inn SET DEFAULT '', ALTER COLUMN phone SET DEFAULT '',
    ALTER COLUMN celphone SET DEFAULT '', ALTER COLUMN fax SET DEFAULT '', ALTER COLUMN a_index SET DEFAULT '',
    ALTER COLUMN a_region SET DEFAULT '', ALTER COLUMN a_city SET DEFAULT '', ALTER COLUMN a_address SET DEFAULT '',
    ALTER COLUMN h_index SET DEFAULT '', ALTER COLUMN h_region SET DEFAULT '', ALTER COLUMN h_city SET DEFAULT '',
    ALTER COLUMN h_address SET DEFAULT '', ALTER COLUMN passport_series SET DEFAULT '',
    ALTER COLUMN passport_number SET DEFAULT '', ALTER COLUMN passport_given SET DEFAULT '';
UPDATE Manager SET inn = COALESCE(inn, ''), phone = COALESCE(phone, ''), celphone = COALESCE(celphone, ''),
    fax = COALESCE(fax, ''), a_index = COALESCE(a_index, ''), a_region = COALESCE(a_region, ''),
    a_city = COALESCE(a_city, ''), a_address = COALESCE(a_address, ''), h_index = COALESCE(h_index, ''),
    h_region = COALESCE(h_region, ''), h_city = COALESCE(h_city, ''), h_address = COALESCE(h_address, ''),
    passport_series = COALESCE(passport_series, ''), passport_number = COALESCE(passport_number, ''),
    passport_given = COALESCE(passport_given, '')
    WHERE inn IS NULL OR phone IS NULL OR celphone IS NULL OR fax IS NULL OR a_index IS NULL OR a_region IS NULL OR
    a_city IS NULL OR a_address IS NULL OR h_index IS NULL OR h_region IS NULL OR h_city IS NULL OR
    h_address IS NULL OR passport_series IS NULL OR passport_number IS NULL OR passport_given IS NULL;
-- The EFRSB messages (002's Efir) send the manager's login, password and address for letters as stored: never NULL.
ALTER TABLE Manager ALTER COLUMN c_address SET DEFAULT '', ALTER COLUMN efir_login SET DEFAULT '', ALTER COLUMN efir_pswd SET DEFAULT '';
UPDATE Manager SET c_address = COALESCE(c_address, ''), efir_login = COALESCE(efir_login, ''), efir_pswd = COALESCE(efir_pswd, '')
    WHERE c_address IS NULL OR efir_login IS NULL OR efir_pswd IS NULL;
