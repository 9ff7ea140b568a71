-- The creditors' registry document (010's registry print through 004's RegistryGenerator): its
-- template Templates/registry.xslt (shipped by 004) and the parameters the template reads.
INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, custom, extend, onblank, excluded)
VALUES ('00000064-0000-0000-0000-000000000000', 0, 'Реестр требований кредиторов', 'registry.xslt', FALSE, FALSE, 0, FALSE, 'xslt', FALSE, FALSE)
ON CONFLICT (document_id) DO NOTHING;

INSERT INTO Params (param_id, name, datasource, dataname, type, visible) VALUES
    ('0000010e-0000-0000-0000-000000000000', 'Дата, на которую формируется новый реестр кредиторов', 'preconstructed', 'registrynew.date', '7', TRUE),
    ('00004e21-0000-0000-0000-000000000000', 'Должник - застройщик', 'preconstructed', 'registrynew.is_buildings', '7', TRUE),
    ('00004e22-0000-0000-0000-000000000000', 'Первая очередь: кредиторы', 'preconstructed', 'registrynew.firstqueueinfo', '7', TRUE),
    ('00004e23-0000-0000-0000-000000000000', 'Первая очередь: требования', 'preconstructed', 'registrynew.firstqueueclaim', '7', TRUE),
    ('00004e24-0000-0000-0000-000000000000', 'Вторая очередь: кредиторы', 'preconstructed', 'registrynew.secondqueueinfo', '7', TRUE),
    ('00004e25-0000-0000-0000-000000000000', 'Вторая очередь: требования', 'preconstructed', 'registrynew.secondqueueclaim', '7', TRUE),
    ('00004e26-0000-0000-0000-000000000000', 'Третья очередь, обеспеченные залогом: кредиторы', 'preconstructed', 'registrynew.thirdqueueinfop1', '7', TRUE),
    ('00004e27-0000-0000-0000-000000000000', 'Третья очередь, обеспеченные залогом: требования', 'preconstructed', 'registrynew.thirdqueueclaimp1', '7', TRUE),
    ('00004e28-0000-0000-0000-000000000000', 'Третья очередь, не обеспеченные залогом: кредиторы', 'preconstructed', 'registrynew.thirdqueueinfop2', '7', TRUE),
    ('00004e29-0000-0000-0000-000000000000', 'Третья очередь, не обеспеченные залогом: требования', 'preconstructed', 'registrynew.thirdqueueclaimp2', '7', TRUE),
    ('00004e2a-0000-0000-0000-000000000000', 'Третья очередь, проценты: требования', 'preconstructed', 'registrynew.thirdqueueclaimp3', '7', TRUE),
    ('00004e2b-0000-0000-0000-000000000000', 'Третья очередь, штрафные санкции: кредиторы', 'preconstructed', 'registrynew.thirdqueueinfop4', '7', TRUE),
    ('00004e2c-0000-0000-0000-000000000000', 'Третья очередь, штрафные санкции: требования', 'preconstructed', 'registrynew.thirdqueueclaimp4', '7', TRUE),
    ('00004e2d-0000-0000-0000-000000000000', 'Третья очередь застройщика, обеспеченные залогом: кредиторы', 'preconstructed', 'registrynew.bqueueinfop1', '7', TRUE),
    ('00004e2e-0000-0000-0000-000000000000', 'Третья очередь застройщика, обеспеченные залогом: требования', 'preconstructed', 'registrynew.bqueueclaimp1', '7', TRUE),
    ('00004e2f-0000-0000-0000-000000000000', 'Третья очередь застройщика, не обеспеченные залогом: кредиторы', 'preconstructed', 'registrynew.bqueueinfop2', '7', TRUE),
    ('00004e30-0000-0000-0000-000000000000', 'Третья очередь застройщика, не обеспеченные залогом: требования', 'preconstructed', 'registrynew.bqueueclaimp2', '7', TRUE),
    ('00004e31-0000-0000-0000-000000000000', 'Третья очередь застройщика, проценты: требования', 'preconstructed', 'registrynew.bqueueclaimp3', '7', TRUE),
    ('00004e32-0000-0000-0000-000000000000', 'Третья очередь застройщика, штрафные санкции: кредиторы', 'preconstructed', 'registrynew.bqueueinfop4', '7', TRUE),
    ('00004e33-0000-0000-0000-000000000000', 'Третья очередь застройщика, штрафные санкции: требования', 'preconstructed', 'registrynew.bqueueclaimp4', '7', TRUE)
ON CONFLICT (param_id) DO NOTHING;

INSERT INTO DocumentParams (document_id, param_id)
SELECT '00000064-0000-0000-0000-000000000000', p.param_id FROM Params p WHERE p.param_id IN (
    '0000010e-0000-0000-0000-000000000000',
    '00004e21-0000-0000-0000-000000000000',
    '00004e22-0000-0000-0000-000000000000',
    '00004e23-0000-0000-0000-000000000000',
    '00004e24-0000-0000-0000-000000000000',
    '00004e25-0000-0000-0000-000000000000',
    '00004e26-0000-0000-0000-000000000000',
    '00004e27-0000-0000-0000-000000000000',
    '00004e28-0000-0000-0000-000000000000',
    '00004e29-0000-0000-0000-000000000000',
    '00004e2a-0000-0000-0000-000000000000',
    '00004e2b-0000-0000-0000-000000000000',
    '00004e2c-0000-0000-0000-000000000000',
    '00004e2d-0000-0000-0000-000000000000',
    '00004e2e-0000-0000-0000-000000000000',
    '00004e2f-0000-0000-0000-000000000000',
    '00004e30-0000-0000-0000-000000000000',
    '00004e31-0000-0000-0000-000000000000',
    '00004e32-0000-0000-0000-000000000000',
    '00004e33-0000-0000-0000-000000000000')
AND NOT EXISTS (SELECT 1 FROM DocumentParams dp WHERE dp.document_id = '00000064-0000-0000-0000-000000000000' AND dp.param_id = p.param_id);

-- The registry's creditors' lists read the procedure's case number unguarded (a typed row reads NULL as ''); the
-- screens test it for NULL, so it has no default.
ALTER TABLE ManagerProcedure ALTER COLUMN verdict_def_id DROP DEFAULT;
