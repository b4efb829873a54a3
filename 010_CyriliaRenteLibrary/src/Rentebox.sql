-- Rentebox.mdb: the tables of one lender (AB) in the layout that WeldaRio's RenteInserter writes through
-- the OleDb stand-in (stubs/OleDb), first the tables and their keys, then a few rows for Rentebox to read.
-- Under the stand-in the database is a SQLite file:
--   sqlite3 Rentebox.mdb < Rentebox.sql
-- Types are Jet's, so the stand-in hands SINGLE, BYTE and INTEGER back as Jet does; dates are text.

CREATE TABLE Rente_AB (Ren_Cd_Arrangement INTEGER NOT NULL, Ren_Cd_HypVorm INTEGER NOT NULL, Ren_Cd_Soort BYTE NOT NULL,
  Ren_Cd_Rentevorm INTEGER NOT NULL, Ren_Cd_Bouwtype INTEGER NOT NULL, Ren_An_Vast INTEGER NOT NULL, Ren_An_Bedenk INTEGER NOT NULL,
  Ren_Pc_Bandbreedte SINGLE NOT NULL, Ren_Pc_MinExecutie SINGLE NOT NULL, Ren_Pc_MaxExecutie SINGLE NOT NULL, Ren_In_Marktwaarde YESNO NOT NULL,
  Ren_Pc_MwVanaf SINGLE NOT NULL, Ren_Pc_MwTotMet SINGLE NOT NULL, Ren_In_NHG YESNO NOT NULL,
  Ren_Pc_Bovenmarge SINGLE NOT NULL, Ren_Pc_Ondermarge SINGLE NOT NULL, Ren_Pc SINGLE NOT NULL);
CREATE INDEX Rente_AB_ID_Cd_Arrangement ON Rente_AB(Ren_Cd_Arrangement);
CREATE INDEX Rente_AB_ID_Cd_HypVorm ON Rente_AB(Ren_Cd_HypVorm);
CREATE INDEX Rente_AB_ID_Cd_Soort ON Rente_AB(Ren_Cd_Soort);
CREATE INDEX Rente_AB_ID_Cd_Rentevorm ON Rente_AB(Ren_Cd_Rentevorm);
CREATE INDEX Rente_AB_ID_Cd_Bouwtype ON Rente_AB(Ren_Cd_Bouwtype);

CREATE TABLE Arrangementen_AB (Arr_Cd_Arrangement INTEGER NOT NULL, Arr_Om_Arrangement STRING(50) NOT NULL, Arr_Dt_Ingang DATE NOT NULL);
CREATE UNIQUE INDEX Arrangementen_AB_PK_arrangementen_ar ON Arrangementen_AB (Arr_Cd_Arrangement);

CREATE TABLE Hypotheken_AB (Hyp_Cd_Arrangement INTEGER NOT NULL, Hyp_Cd_Hypvorm INTEGER NOT NULL, Hyp_Om_Hypotheek STRING(100) NOT NULL, Hyp_Cd_Aflosvorm INTEGER NOT NULL);
CREATE UNIQUE INDEX Hypotheken_AB_PK_hypotheken_ar ON Hypotheken_AB (Hyp_Cd_Arrangement, Hyp_Cd_Hypvorm);

CREATE TABLE Rentesoorten_AB (Srt_Cd_Rentevorm INTEGER NOT NULL, Srt_Cd_Rente INTEGER NOT NULL, Srt_Om_Rente STRING(50) NOT NULL,
  Srt_Cd_Rentesoort INTEGER NOT NULL, Srt_Cd_RenteMij STRING(6));
CREATE UNIQUE INDEX Rentesoorten_AB_PK_rentesoorten_ar ON Rentesoorten_AB (Srt_Cd_Rentevorm, Srt_Cd_Rente);

CREATE TABLE Versie_AB (Ver_Nr STRING(15) NOT NULL);

INSERT INTO Versie_AB VALUES ('2024.11');
INSERT INTO Arrangementen_AB VALUES (1, 'Standaard', '2024-03-15');
INSERT INTO Hypotheken_AB VALUES (1, 10, 'Annuiteit', 2);
-- Rate form 1: variant 1 fixed (agreement 1), variant 2 variable (agreement 3).
INSERT INTO Rentesoorten_AB VALUES
  (1, 1, 'Rentevast', 1, 'RV'),
  (1, 2, 'Variabel', 3, 'VAR');
-- Columns: arrangement, mortgage form, rate kind, rate form, building type, fixed and reflection months,
-- bandwidth, execution from/to, by market value, market value from/to (0 = open), NHG, upper and lower
-- margin, rate. 10 years fixed: without NHG by market-value class 0-60, 60-80, 80-90, 90-open; with NHG one.
INSERT INTO Rente_AB VALUES
  (1, 10, 1, 1, 0, 120, 0, 0, 0, 0, TRUE, 0, 60, FALSE, 0.1, 0.05, 3.2),
  (1, 10, 1, 1, 0, 120, 0, 0, 0, 0, TRUE, 60, 80, FALSE, 0.1, 0.05, 3.35),
  (1, 10, 1, 1, 0, 120, 0, 0, 0, 0, TRUE, 80, 90, FALSE, 0.1, 0.05, 3.5),
  (1, 10, 1, 1, 0, 120, 0, 0, 0, 0, TRUE, 90, 0, FALSE, 0.1, 0.05, 3.8),
  (1, 10, 1, 1, 0, 120, 0, 0, 0, 0, TRUE, 0, 0, TRUE, 0.1, 0.05, 3);
