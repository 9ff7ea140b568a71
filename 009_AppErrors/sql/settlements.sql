-- Справочник населенных пунктов: субъекты РФ, их районы и населенные пункты.
-- Таблицы названы так, как их называет SQL справочника (без кавычек). Файл можно запускать повторно.
SET client_min_messages = warning;


CREATE TABLE IF NOT EXISTS Regions (
    ID smallint PRIMARY KEY,
    FullName varchar(41) NOT NULL
);

-- SubRegionID нумерует районы внутри своего региона.
CREATE TABLE IF NOT EXISTS SubRegions (
    RegionID smallint NOT NULL REFERENCES Regions (ID),
    SubRegionID smallint NOT NULL,
    FullName varchar(36) NOT NULL,
    PRIMARY KEY (RegionID, SubRegionID)
);

-- subregion_id = 0, когда район не указан.
CREATE TABLE IF NOT EXISTS Settlements (
    ID serial PRIMARY KEY,
    name varchar(40) NOT NULL,
    abbreviation varchar(50),
    region_id smallint NOT NULL REFERENCES Regions (ID),
    subregion_id smallint,
    post_index varchar(6),
    phone_code varchar(7),
    SettlementFullName varchar(60)
);

INSERT INTO Regions (ID, FullName) VALUES
    (18, 'Удмуртская Республика'),
    (50, 'Московская область'),
    (77, 'Москва'),
    (78, 'Санкт-Петербург')
ON CONFLICT DO NOTHING;

INSERT INTO SubRegions (RegionID, SubRegionID, FullName) VALUES
    (18, 1, 'Завьяловский район'),
    (50, 1, 'Одинцовский район')
ON CONFLICT DO NOTHING;

INSERT INTO Settlements (name, abbreviation, region_id, subregion_id, post_index, phone_code, SettlementFullName)
SELECT v.name, v.abbreviation, v.region_id, v.subregion_id, v.post_index, v.phone_code, v.abbreviation || ' ' || v.name
FROM (VALUES
    ('Ижевск', 'город', 18, 0, '426000', '3412'),
    ('Завьялово', 'село', 18, 1, '427000', '3412'),
    ('Одинцово', 'город', 50, 1, '143000', '495'),
    ('Москва', 'город', 77, 0, '101000', '495'),
    ('Санкт-Петербург', 'город', 78, 0, '190000', '812')
) AS v (name, abbreviation, region_id, subregion_id, post_index, phone_code)
WHERE NOT EXISTS (SELECT 1 FROM Settlements s WHERE s.name = v.name AND s.region_id = v.region_id);
