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

-- The auction and report exports (DeptorExporter) read these texts unguarded, which a typed row reads as '' when NULL;
-- the screens tell a field left empty by NULL (IscelphoneNull and the like), so an empty one is NULL, not ''.
ALTER TABLE Manager ALTER COLUMN inn DROP DEFAULT, ALTER COLUMN phone DROP DEFAULT,
    ALTER COLUMN celphone DROP DEFAULT, ALTER COLUMN fax DROP DEFAULT, ALTER COLUMN a_index DROP DEFAULT,
    ALTER COLUMN a_region DROP DEFAULT, ALTER COLUMN a_city DROP DEFAULT, ALTER COLUMN a_address DROP DEFAULT,
    ALTER COLUMN h_index DROP DEFAULT, ALTER COLUMN h_region DROP DEFAULT, ALTER COLUMN h_city DROP DEFAULT,
    ALTER COLUMN h_address DROP DEFAULT, ALTER COLUMN passport_series DROP DEFAULT,
    ALTER COLUMN passport_number DROP DEFAULT, ALTER COLUMN passport_given DROP DEFAULT;
UPDATE Manager SET inn = NULLIF(inn, ''), phone = NULLIF(phone, ''), celphone = NULLIF(celphone, ''),
    fax = NULLIF(fax, ''), a_index = NULLIF(a_index, ''), a_region = NULLIF(a_region, ''),
    a_city = NULLIF(a_city, ''), a_address = NULLIF(a_address, ''), h_index = NULLIF(h_index, ''),
    h_region = NULLIF(h_region, ''), h_city = NULLIF(h_city, ''), h_address = NULLIF(h_address, ''),
    passport_series = NULLIF(passport_series, ''), passport_number = NULLIF(passport_number, ''),
    passport_given = NULLIF(passport_given, '')
    WHERE inn = '' OR phone = '' OR celphone = '' OR fax = '' OR a_index = '' OR a_region = '' OR
    a_city = '' OR a_address = '' OR h_index = '' OR h_region = '' OR h_city = '' OR
    h_address = '' OR passport_series = '' OR passport_number = '' OR passport_given = '';
-- The EFRSB messages (002's Efir) send the manager's login, password and address for letters as stored: the login never
-- NULL; the password and the address, which the screens test for NULL, NULL when empty.
ALTER TABLE Manager ALTER COLUMN c_address DROP DEFAULT, ALTER COLUMN efir_login SET DEFAULT '', ALTER COLUMN efir_pswd DROP DEFAULT;
UPDATE Manager SET c_address = NULLIF(c_address, ''), efir_login = COALESCE(efir_login, ''), efir_pswd = NULLIF(efir_pswd, '')
    WHERE c_address = '' OR efir_login IS NULL OR efir_pswd = '';
