-- The documents the meeting page offers for a procedure kind beside its template groups (003's
-- JsonDBFactory.GetTemplatesByGroup; AssemblyController.OpenTemplateDocument opens the generation form
-- on them): the creditors' register (37), the external manager's report to the court (76), the bulletin
-- on an extra agenda question (421) and the proposals on the sale of the debtor's property by auction
-- (10170), by public offer (10296) and not electronically (10304). Templates in 004's Templates.
INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, custom, extend, onblank, excluded) VALUES
    ('00000025-0000-0000-0000-000000000000', 0, 'Реестр кредиторов', 'creditorlist.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE),
    ('0000004c-0000-0000-0000-000000000000', 0, 'Отчет о деятельности внешнего управляющего в АС', 'activityreport.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE),
    ('000001a5-0000-0000-0000-000000000000', 0, 'Бюллетень для голосования по включению дополнительного вопроса', 'bulletin.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE),
    ('000027ba-0000-0000-0000-000000000000', 0, 'Предложение о порядке, сроках и условиях продажи имущества должника (аукцион)', 'saleoffer.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE),
    ('00002838-0000-0000-0000-000000000000', 0, 'Предложение о порядке, сроках, условиях продажи имущества (публичное предложение)', 'saleoffer.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE),
    ('00002840-0000-0000-0000-000000000000', 0, 'Предложение о порядке, сроках, условиях продажи имущества (не электронно)', 'saleoffer.xslt', FALSE, FALSE, 0, FALSE, 'html', FALSE, FALSE)
ON CONFLICT (document_id) DO NOTHING;

INSERT INTO Params (param_id, name, datasource, dataname, type, visible) VALUES
    ('00002410-0000-0000-0000-000000000000', 'Количество кредиторов', 'preconstructed', 'creditor.count', '1', TRUE),
    ('00002411-0000-0000-0000-000000000000', 'Сумма требований кредиторов', 'preconstructed', 'creditor.total_sum', '1', TRUE),
    ('00002412-0000-0000-0000-000000000000', 'Имущество должника', 'preconstructed', 'itemlist.table', '1', TRUE)
ON CONFLICT (param_id) DO NOTHING;

INSERT INTO DocumentParams (document_id, param_id)
SELECT d, p FROM (VALUES
    ('00000025-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('00000025-0000-0000-0000-000000000000'::uuid, '00002410-0000-0000-0000-000000000000'::uuid),
    ('00000025-0000-0000-0000-000000000000'::uuid, '00002411-0000-0000-0000-000000000000'::uuid),
    ('0000004c-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('0000004c-0000-0000-0000-000000000000'::uuid, '000023fd-0000-0000-0000-000000000000'::uuid),
    ('000001a5-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('000001a5-0000-0000-0000-000000000000'::uuid, '000001fd-0000-0000-0000-000000000000'::uuid),
    ('000001a5-0000-0000-0000-000000000000'::uuid, '000023fb-0000-0000-0000-000000000000'::uuid),
    ('000001a5-0000-0000-0000-000000000000'::uuid, '000023fc-0000-0000-0000-000000000000'::uuid),
    ('000027ba-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('000027ba-0000-0000-0000-000000000000'::uuid, '00002412-0000-0000-0000-000000000000'::uuid),
    ('00002838-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('00002838-0000-0000-0000-000000000000'::uuid, '00002412-0000-0000-0000-000000000000'::uuid),
    ('00002840-0000-0000-0000-000000000000'::uuid, '0000001c-0000-0000-0000-000000000000'::uuid),
    ('00002840-0000-0000-0000-000000000000'::uuid, '00002412-0000-0000-0000-000000000000'::uuid)
) AS v(d, p)
WHERE NOT EXISTS (SELECT 1 FROM DocumentParams dp WHERE dp.document_id = v.d AND dp.param_id = v.p);
