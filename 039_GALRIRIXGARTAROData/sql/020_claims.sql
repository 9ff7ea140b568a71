-- The creditors' claims registry and the meetings (the typed DataSets of 039 named in each
-- CREATE TABLE). Re-runnable: scripts/db.sh applies it at each start. The queries of the
-- business objects also read Contact and ManagerProcedure (010_procedures.sql). No seed rows:
-- the code names none of these rows by a fixed id.

-- CreditorRegistryDS.CreditorRegistry: one line per creditor, queue and part of a procedure.
CREATE TABLE IF NOT EXISTS CreditorRegistry (
    registry_id uuid PRIMARY KEY,
    manproc_id uuid,
    contact_id uuid,
    creditor_no bigint,
    number_line bigint,
    queue smallint,
    part smallint,
    date_in timestamp,
    building_id uuid,
    "note" text,
    move_note text,
    requisites text,
    is_moved boolean,
    author uuid,
    root_id uuid,
    prev_id uuid,
    next_id uuid,
    is_archive boolean
);
CREATE INDEX IF NOT EXISTS ix_creditorregistry_manproc ON CreditorRegistry (manproc_id);

-- CreditorRegistryDS.CreditorClaim
CREATE TABLE IF NOT EXISTS CreditorClaim (
    claim_id uuid PRIMARY KEY,
    registry_id uuid,
    manproc_id uuid,
    man_proc_team_id uuid,
    claim_no bigint,
    number_line bigint,
    commitment text,
    claim text,
    reason text,
    "note" text,
    comment text,
    claim_sum numeric,
    claim_date timestamp,
    date_in timestamp,
    receipt_date timestamp,
    include boolean,
    exclude_date timestamp,
    exclude_reason text,
    save_changed_date timestamp,
    datetime_added timestamp,
    status integer,
    claim_group_id uuid,
    prev_group_id uuid,
    claim_ref_id uuid,
    transaction_id uuid,
    casebook_doc_id uuid,
    building_id uuid,
    building_info text,
    building_sum numeric,
    building_rest numeric,
    canvote boolean,
    claim_is_note_vote boolean,
    perc_rate numeric,
    perc_period text,
    info_about_account_transaction text,
    author uuid,
    root_id uuid,
    prev_id uuid,
    next_id uuid,
    is_archive boolean
);
CREATE INDEX IF NOT EXISTS ix_creditorclaim_manproc ON CreditorClaim (manproc_id);
CREATE INDEX IF NOT EXISTS ix_creditorclaim_registry ON CreditorClaim (registry_id);

-- CreditorRegistryDS.CreditorClaimHistory: the payments of a claim.
CREATE TABLE IF NOT EXISTS CreditorClaimHistory (
    hist_id uuid PRIMARY KEY,
    claim_id uuid,
    manproc_id uuid,
    number_line bigint,
    date_in timestamp,
    date_paid timestamp,
    sum_paid numeric,
    sum_rest numeric,
    percent numeric,
    comment text,
    "note" text,
    link_to_next text,
    outcome_id uuid,
    transaction_id uuid,
    merge_id uuid,
    root_id uuid,
    prev_id uuid,
    next_id uuid,
    is_archive boolean
);
CREATE INDEX IF NOT EXISTS ix_creditorclaimhistory_claim ON CreditorClaimHistory (claim_id);

-- CreditorRegistryDS.CreditorClaimPawn: the pledges securing a claim.
CREATE TABLE IF NOT EXISTS CreditorClaimPawn (
    pawn_id uuid PRIMARY KEY,
    claim_id uuid,
    manproc_id uuid,
    number_line bigint,
    date_in timestamp,
    contract text,
    pawn_sum numeric,
    "note" text,
    root_id uuid,
    prev_id uuid,
    next_id uuid,
    is_archive boolean
);

-- CommitmentDS
CREATE TABLE IF NOT EXISTS Commitment (
    commitment_id uuid PRIMARY KEY,
    commitment_name text,
    non_voting boolean
);

-- BuildingDS
CREATE TABLE IF NOT EXISTS Building (
    building_id uuid PRIMARY KEY,
    manproc_id uuid,
    number integer,
    name text,
    address text,
    fulladdress text,
    building_sum numeric,
    building_rest numeric,
    author uuid
);

-- AssemblyDS: a meeting; agenda, participants and address live in json.
CREATE TABLE IF NOT EXISTS Assembly (
    assembly_id uuid PRIMARY KEY,
    manproc_id uuid,
    type integer,
    assembly_date timestamp,
    assembly_doc_begin timestamp,
    assembly_doc_end timestamp,
    assembly_reg_begin timestamp,
    assembly_reg_end timestamp,
    done boolean,
    incomplete boolean,
    inspection_address boolean,
    author uuid,
    msgInFedresursDate timestamp,
    msgInFedresursNumber text,
    json text
);
CREATE INDEX IF NOT EXISTS ix_assembly_manproc ON Assembly (manproc_id);
-- AssemblyAdapter.IsAbsentee and JsonParametersForAbsenteeAssembly (the absentee meeting's results).
ALTER TABLE Assembly ADD COLUMN IF NOT EXISTS is_absentee boolean;
ALTER TABLE Assembly ADD COLUMN IF NOT EXISTS absentee_json text;

-- The representatives of the debtor's creditors (010 CreditorRepresentativeController): the page's JSON.
CREATE TABLE IF NOT EXISTS CreditorRepresentative (
    representative_id uuid PRIMARY KEY,
    debtor_id uuid,
    manproc_id uuid,
    creditor_contact_id uuid,
    json text
);
CREATE INDEX IF NOT EXISTS ix_creditor_representative_debtor ON CreditorRepresentative (debtor_id, creditor_contact_id);

-- AssemblyRepresentativeDS
CREATE TABLE IF NOT EXISTS AssemblyRepresentative (
    repr_id uuid PRIMARY KEY,
    manproc_id uuid,
    name text,
    party_name text,
    address text,
    passport text,
    document text,
    status smallint,
    custom_status text
);

-- MessagesDS
CREATE TABLE IF NOT EXISTS Messages (
    message_id uuid PRIMARY KEY,
    user_id uuid,
    object_id uuid,
    object_type integer,
    title text,
    date_created timestamp,
    is_readed boolean
);
-- The ids a message points to besides object_id, joined by ";" (SearchCommandHandler opens a task by them).
ALTER TABLE Messages ADD COLUMN IF NOT EXISTS reference_id text;

-- The creditor's name and address as an imported registry of housing gives them (CreditorRegistryDS).
ALTER TABLE CreditorRegistry ADD COLUMN IF NOT EXISTS name text, ADD COLUMN IF NOT EXISTS address text;

-- The construction object's sums and full address are read unguarded (BuildingDS gives new rows the same defaults).
ALTER TABLE Building ALTER COLUMN building_sum SET DEFAULT 0, ALTER COLUMN building_rest SET DEFAULT 0, ALTER COLUMN fulladdress SET DEFAULT '';
UPDATE Building SET building_sum = COALESCE(building_sum, 0), building_rest = COALESCE(building_rest, 0), fulladdress = COALESCE(fulladdress, '')
    WHERE building_sum IS NULL OR building_rest IS NULL OR fulladdress IS NULL;

-- The kind of obligation (Commitment) the claim card chose.
ALTER TABLE CreditorClaim ADD COLUMN IF NOT EXISTS commitment_id uuid;

-- A claim belongs to the procedure and building of its registry line (CreditorClaimBO.Create takes them from it); claims stored without them get them here.
UPDATE CreditorClaim cc SET manproc_id = COALESCE(cc.manproc_id, cr.manproc_id), building_id = COALESCE(cc.building_id, cr.building_id)
    FROM CreditorRegistry cr WHERE cr.registry_id = cc.registry_id
    AND ((cc.manproc_id IS NULL AND cr.manproc_id IS NOT NULL) OR (cc.building_id IS NULL AND cr.building_id IS NOT NULL));
