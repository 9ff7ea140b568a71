-- The estate, the debts owed to the debtor, the debtor's bank accounts, the accounting, the financial
-- analysis and the budget (the typed DataSets of 039 named in each CREATE TABLE). Re-runnable: scripts/db.sh
-- applies it at each start. Seeds only the passport category that AccountCategoryBO.PassportID names.

-- ItemGroupDS
CREATE TABLE IF NOT EXISTS ItemGroup (
    group_id uuid,
    name text,
    showall boolean,
    iscustom boolean,
    group_type integer,
    manproc_id uuid,
    author uuid,
    kind integer,
    parent_group_id uuid,
    report_order_by integer,
    is_personal_property_group boolean,
    PRIMARY KEY (group_id)
);

-- ItemListDS
CREATE TABLE IF NOT EXISTS ItemList (
    item_id uuid,
    manproc_id uuid,
    group_id uuid,
    item_number smallint,
    name text,
    inventory_number text,
    comment text,
    valuta text,
    quantity double precision,
    item_sum double precision,
    price_balance double precision,
    price_estimation double precision,
    price_permanent double precision,
    price_manager double precision,
    price_sold double precision,
    made_year smallint,
    region_code text,
    at_balance boolean,
    bank uuid,
    type6 integer,
    tag integer,
    is_available boolean,
    item_deposit boolean,
    item_exclude boolean,
    item_sold boolean,
    date_sold timestamp,
    sold_contract_number text,
    is_write_off boolean,
    write_off_date timestamp,
    write_off_reason text,
    is_canceled boolean,
    is_personal boolean,
    claim_id uuid,
    json text,
    report_string text,
    has_pinned_file boolean,
    bidding_stage_id integer,
    category_id integer,
    fedresurs_class_json text,
    recepient_all boolean,
    recepient_pro boolean,
    recepient_pro_json text,
    author uuid,
    PRIMARY KEY (item_id)
);

ALTER TABLE ItemList ADD COLUMN IF NOT EXISTS owned_by_mortgagee boolean;
ALTER TABLE ItemList ADD COLUMN IF NOT EXISTS owned_by_price double precision;
ALTER TABLE ItemList ADD COLUMN IF NOT EXISTS owned_by_reason text;

-- PersonalItemDS
CREATE TABLE IF NOT EXISTS PersonalItem (
    item_id uuid,
    manproc_id uuid,
    json text,
    author uuid,
    PRIMARY KEY (item_id)
);

-- DeptorsPropertyDS
CREATE TABLE IF NOT EXISTS DeptorsProperty (
    ID uuid,
    manproc_id uuid,
    PropNumber integer,
    PropName text,
    PropOwner text,
    PropNote text,
    PropPriceBalance double precision,
    PropPriceEstimation double precision,
    PropPricePermanent double precision,
    PRIMARY KEY (ID)
);

-- DeptorsDebtDS
CREATE TABLE IF NOT EXISTS DeptorsDebt (
    ID uuid,
    manproc_id uuid,
    DebtNumber bigint,
    DebitorName text,
    DebitorAddress text,
    inn text,
    debitor_ogrn text,
    debitor_contact_id uuid,
    Summ double precision,
    DebtDate timestamp,
    DebtValue double precision,
    ExactSumm double precision,
    ExactDate timestamp,
    WriteBase text,
    WriteDate timestamp,
    DebtStatus smallint,
    comment text,
    author uuid,
    item_sold boolean,
    price_sold double precision,
    date_sold timestamp,
    sold_contract_number text,
    item_exclude boolean,
    has_request boolean,
    debt_document_reason text,
    debt_date_reason timestamp,
    debt_number_reason text,
    debt_pretenzion text,
    debt_court text,
    debt_executive_documents text,
    debt_sale text,
    debtor_bankruptcy text,
    sum_debited double precision,
    sum_exacted double precision,
    sum_repaid_debtor double precision,
    deduct_json text,
    has_pinned_file boolean,
    analyse_request_hash text,
    analyse_data text,
    analyse_revision integer,
    analyse_price text,
    analyse_url text,
    allow_send_to_probili boolean,
    recepients_to_all boolean,
    recepients_to_pro boolean,
    recepient_pro_json text,
    PRIMARY KEY (ID)
);

-- DeptorAccountDS
CREATE TABLE IF NOT EXISTS DeptorAccount (
    deptor_account_id uuid,
    deptor_id uuid,
    account text,
    account_contact_id uuid,
    account_form text,
    account_type integer,
    account_note text,
    open_date timestamp,
    close_date timestamp,
    is_close boolean,
    is_active boolean,
    is_blocked boolean,
    blocked_date timestamp,
    author uuid,
    PRIMARY KEY (deptor_account_id)
);

ALTER TABLE DeptorAccount ADD COLUMN IF NOT EXISTS starting_balance numeric;

-- AccountDS
CREATE TABLE IF NOT EXISTS Account (
    account_id uuid,
    manproc_id uuid,
    account_name text,
    notes text,
    inreport boolean,
    author uuid,
    is_main boolean,
    account_group integer,
    account_code text,
    analytics_1_code text,
    analytics_1_type text,
    PRIMARY KEY (account_id)
);

-- AccountDS
CREATE TABLE IF NOT EXISTS AccountCategory (
    category_id uuid,
    category_name text,
    category_type text,
    code text,
    target_code text,
    PRIMARY KEY (category_id)
);

-- AccountDS
CREATE TABLE IF NOT EXISTS AccountTransaction (
    transaction_id uuid,
    account_id uuid,
    transaction_type smallint,
    transaction_date timestamp,
    date_created timestamp,
    amount numeric,
    category text,
    subcategory text,
    notes text,
    deptor_account_id uuid,
    merge_id uuid,
    docnum text,
    docdate timestamp,
    doctype text,
    payer text,
    payment_date timestamp,
    payment_basing text,
    author uuid,
    cur_claim_id uuid,
    is_outcome_on_procedure boolean,
    outcome_is_confirmed boolean,
    income_is_confirmed boolean,
    debtor_debt_id uuid,
    sale_debtor_debt_id uuid,
    sale_item_id uuid,
    has_pinned_file boolean,
    PRIMARY KEY (transaction_id)
);
-- "Итоги" reads both flags unguarded; a movement not confirmed in its card counts as confirmed (as 013's 3.200 step
-- sets them), also the imported ones and the start balance. AccountDS gives new rows the same value.
ALTER TABLE AccountTransaction ALTER COLUMN income_is_confirmed SET DEFAULT true, ALTER COLUMN outcome_is_confirmed SET DEFAULT true;
UPDATE AccountTransaction SET income_is_confirmed = COALESCE(income_is_confirmed, true), outcome_is_confirmed = COALESCE(outcome_is_confirmed, true)
    WHERE income_is_confirmed IS NULL OR outcome_is_confirmed IS NULL;

-- FinanalizDS
CREATE TABLE IF NOT EXISTS Finanaliz (
    finanaliz_id uuid,
    manproc_id uuid,
    name text,
    date_created timestamp,
    date_start timestamp,
    date_finish timestamp,
    _step integer,
    unit integer,
    refinancing_rate double precision,
    author uuid,
    PRIMARY KEY (finanaliz_id)
);

-- FinanalizDataDS
CREATE TABLE IF NOT EXISTS Finanaliz_data (
    data_id uuid,
    finanaliz_id uuid,
    date_pick timestamp,
    b110 double precision,
    b120 double precision,
    b130 double precision,
    b135 double precision,
    b140 double precision,
    b145 double precision,
    b150 double precision,
    b190 double precision,
    b210 double precision,
    b211 double precision,
    b212 double precision,
    b213 double precision,
    b214 double precision,
    b215 double precision,
    b216 double precision,
    b217 double precision,
    b220 double precision,
    b230 double precision,
    b231 double precision,
    b240 double precision,
    b241 double precision,
    b250 double precision,
    b260 double precision,
    b270 double precision,
    b290 double precision,
    b300 double precision,
    b410 double precision,
    b411 double precision,
    b420 double precision,
    b430 double precision,
    b431 double precision,
    b432 double precision,
    b470 double precision,
    b490 double precision,
    b510 double precision,
    b515 double precision,
    b520 double precision,
    b590 double precision,
    b610 double precision,
    b620 double precision,
    b621 double precision,
    b622 double precision,
    b623 double precision,
    b624 double precision,
    b625 double precision,
    b630 double precision,
    b640 double precision,
    b650 double precision,
    b660 double precision,
    b690 double precision,
    b700 double precision,
    b940 double precision,
    b960 double precision,
    r010 double precision,
    r020 double precision,
    r029 double precision,
    r030 double precision,
    r040 double precision,
    r050 double precision,
    r060 double precision,
    r070 double precision,
    r080 double precision,
    r090 double precision,
    r100 double precision,
    r140 double precision,
    r141 double precision,
    r142 double precision,
    r150 double precision,
    r190 double precision,
    r200 double precision,
    cr90 double precision,
    lease double precision,
    PRIMARY KEY (data_id)
);

-- BudgetDS
CREATE TABLE IF NOT EXISTS Budget (
    budget_id uuid,
    manproc_id uuid,
    date_composition timestamp,
    date_modification timestamp,
    date_planned timestamp,
    author uuid,
    PRIMARY KEY (budget_id)
);

-- BudgetItemDS
CREATE TABLE IF NOT EXISTS BudgetItem (
    budgetitem_id uuid,
    budget_id uuid,
    itemtype_id uuid,
    description text,
    projected_expense double precision,
    real_expense double precision,
    total_expense double precision,
    PRIMARY KEY (budgetitem_id)
);

-- The line types of a budget by procedure type (parent_id: ProcedureList.procedure_id); BudgetItemDS shows them.
CREATE TABLE IF NOT EXISTS BudgetItemType (
    itemtype_id uuid,
    parent_id uuid,
    name text,
    is_total boolean,
    type_expense integer,
    proceeds_expense boolean,
    sort_order integer,
    PRIMARY KEY (itemtype_id)
);

-- BudgetSettingsDS
CREATE TABLE IF NOT EXISTS BudgetSettings (
    settings_id uuid,
    itemtype_id uuid,
    category_id uuid,
    PRIMARY KEY (settings_id)
);

INSERT INTO AccountCategory (category_id, category_name, category_type)
VALUES ('d1b7c9a0-3f4e-4c1a-9a57-000000000001', 'Паспорт гражданина Российской Федерации', 'P') ON CONFLICT DO NOTHING;

-- The system groups of the estate that the imports file their objects under (DBCommon.SystemItemGroups,
-- id = GetGuid(n)): the 1C import's accounts (FormMassaImport1C) and the Excel import's objects,
-- VAT and cash (MassaObject, MassaNDS, MassaCash). kind is the asset type (DBCommon.AssetsType: 2
-- non-current, 1 current) that the group properties dialog offers parents by; group_type is what
-- ItemEditForm enters an item by (0 an object with prices, 5 a sum, 6 cash desk or bank account).
INSERT INTO ItemGroup (group_id, name, showall, iscustom, group_type, kind, report_order_by, is_personal_property_group) VALUES
    ('00000038-0000-0000-0000-000000000000', 'Основные средства', true, false, 0, 2, 1, false),
    ('0000003d-0000-0000-0000-000000000000', 'Материалы', true, false, 0, 1, 2, false),
    ('0000003c-0000-0000-0000-000000000000', 'Незавершенное производство', true, false, 0, 1, 3, false),
    ('00000039-0000-0000-0000-000000000000', 'Денежные средства', true, false, 5, 1, 4, false),
    ('0000003a-0000-0000-0000-000000000000', 'НДС по приобретенным ценностям', true, false, 5, 1, 5, false),
    ('0000001a-0000-0000-0000-000000000000', 'Объекты имущества', true, false, 0, 2, 6, false),
    ('00000019-0000-0000-0000-000000000000', 'Налог на добавленную стоимость', true, false, 5, 1, 7, false),
    ('00000018-0000-0000-0000-000000000000', 'Денежные средства в кассе и на счетах', true, false, 6, 1, 8, false)
ON CONFLICT DO NOTHING;
-- The 1C import's money (daValuta, 52): the cash desk and the bank accounts it files as sums, under the money group its dialog offers.
INSERT INTO ItemGroup (group_id, name, showall, iscustom, group_type, kind, parent_group_id, report_order_by, is_personal_property_group)
VALUES ('00000034-0000-0000-0000-000000000000', 'Касса и расчетные счета', true, false, 6, 1, '00000039-0000-0000-0000-000000000000', 4, false)
ON CONFLICT DO NOTHING;
-- The same for the system groups an earlier seed stored with kind and group_type 0.
UPDATE ItemGroup SET kind = v.kind, group_type = v.group_type
FROM (VALUES ('00000038-0000-0000-0000-000000000000'::uuid, 2, 0), ('0000003d-0000-0000-0000-000000000000'::uuid, 1, 0),
             ('0000003c-0000-0000-0000-000000000000'::uuid, 1, 0), ('00000039-0000-0000-0000-000000000000'::uuid, 1, 5),
             ('0000003a-0000-0000-0000-000000000000'::uuid, 1, 5), ('0000001a-0000-0000-0000-000000000000'::uuid, 2, 0),
             ('00000019-0000-0000-0000-000000000000'::uuid, 1, 5), ('00000018-0000-0000-0000-000000000000'::uuid, 1, 6)) AS v (group_id, kind, group_type)
WHERE ItemGroup.group_id = v.group_id AND ItemGroup.kind = 0 AND ItemGroup.group_type = 0;
