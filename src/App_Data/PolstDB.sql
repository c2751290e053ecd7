-- PolstDB: one table a model of Polst.Model, column names as its properties. Safe to load again.
CREATE TABLE IF NOT EXISTS State (Id varchar(2) PRIMARY KEY, Name text NOT NULL);
CREATE TABLE IF NOT EXISTS County (Id integer PRIMARY KEY, Name text NOT NULL);
CREATE TABLE IF NOT EXISTS Cert (Id integer PRIMARY KEY, Name text NOT NULL);
CREATE TABLE IF NOT EXISTS Hospital (Id serial PRIMARY KEY, Name text, Address text, City text, StateId varchar(2),
    CountyId integer, Zip text, Phone text, Fax text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS MedicUnit (Id serial PRIMARY KEY, Name text, Address text, City text, StateId varchar(2),
    CountyId integer, Zip text, Phone text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS ProposedSender (Id serial PRIMARY KEY, Name text, Address1 text, Address2 text, Phone text,
    Ext text, Fax text, City text, StateID varchar(2), Zip text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS SigningPhys (Id serial PRIMARY KEY, Name text, CertID integer, Verified boolean NOT NULL DEFAULT false,
    Active boolean NOT NULL DEFAULT true, Licenses text, LicenseExpireDate date);
CREATE TABLE IF NOT EXISTS PCP (Id serial PRIMARY KEY, Name text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS NotFoundReason (Id serial PRIMARY KEY, Name text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS RequestReason (Id serial PRIMARY KEY, Name text, Active boolean NOT NULL DEFAULT true);
CREATE TABLE IF NOT EXISTS SignatureRelationship (Id serial PRIMARY KEY, Name text, Active boolean NOT NULL DEFAULT true);

INSERT INTO State VALUES ('OR', 'Oregon'), ('WA', 'Washington'), ('CA', 'California'), ('ID', 'Idaho')
    ON CONFLICT DO NOTHING;
INSERT INTO County VALUES (1, 'Multnomah'), (2, 'Washington'), (3, 'Clackamas'), (4, 'Lane') ON CONFLICT DO NOTHING;
INSERT INTO Cert VALUES (1, 'MD'), (2, 'DO'), (3, 'NP'), (4, 'PA') ON CONFLICT DO NOTHING;
