-- The regulatory bodies (КО) a debtor's requests go to, kept per debtor and kind of body
-- (010 GARTARO.Data.CS.RegulationContacts.BO.RegulationContactsBO). contact holds the body as the
-- address service answered it (JSON), empty when it answered nothing. Re-runnable.
CREATE TABLE IF NOT EXISTS RegulationContact (
    contact_id uuid,
    deptor_id uuid,
    manager_id uuid,
    contact_type text,
    post_index text,
    contact text,
    PRIMARY KEY (contact_id)
);
