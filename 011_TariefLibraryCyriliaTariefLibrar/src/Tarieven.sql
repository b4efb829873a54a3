-- Tarieven.mdb: every table and column that TariefLibrary.Tarieven reads (ReadFromDatabase and the
-- live lookups of Tarieven.Lookups.vb), with the plain rows of one fiscal year (2024) and one NHG/GHF norm
-- period (2024, month 1). Under the OleDb stand-in (stubs/OleDb) the database is a SQLite file:
--   sqlite3 Tarieven.mdb < Tarieven.sql
-- Types are Jet's, so the stand-in hands SINGLE, BYTE, SHORT and INTEGER back as Jet does; dates are text.

CREATE TABLE Versie (Ver_Jr_Fiscaal INTEGER, Ver_Nr TEXT);
INSERT INTO Versie VALUES
  (2024, '2024.1');

CREATE TABLE Tbl_Portfoliopunten (Id INTEGER, company TEXT, vraagnr INTEGER, antwoordnr INTEGER, punten INTEGER);
INSERT INTO Tbl_Portfoliopunten VALUES
  (1, 'AB', 1, 1, 5),
  (2, 'AB', 1, 2, 10);

CREATE TABLE Tbl_Portfoliodata (Id INTEGER, Naam TEXT, GemRend SINGLE, StdDev SINGLE);
INSERT INTO Tbl_Portfoliodata VALUES
  (1, 'Defensief', 4.5, 6.0),
  (2, 'Offensief', 7.0, 15.0);

-- Box 1 brackets; Bls_Bd_Tot 0 is the open top, Pc_Aktief before and Pc_InAktief after AOW age.
CREATE TABLE Tbl_Belastingschijf (Tar_Jr_Fiscaal INTEGER, Bls_Bd_Van DOUBLE, Bls_Bd_Tot DOUBLE, Bls_Pc_Aktief SINGLE, Bls_Pc_InAktief SINGLE);
INSERT INTO Tbl_Belastingschijf VALUES
  (2024, 0, 38098, 36.97, 19.07),
  (2024, 38098, 75518, 36.97, 36.97),
  (2024, 75518, 0, 49.5, 49.5);

CREATE TABLE Tbl_BelastingschijfBox2 (Tar_Jr_Fiscaal INTEGER, Bls_Bd_Van DOUBLE, Bls_Bd_Tot DOUBLE, Bls_Pc_Aktief SINGLE);
INSERT INTO Tbl_BelastingschijfBox2 VALUES
  (2024, 0, 67000, 24.5),
  (2024, 67000, 0, 33.0);

CREATE TABLE Tbl_Tariefgroep (Tgp_Id INTEGER, Tgp_Bd_Min DOUBLE, Tgp_Bd_Max DOUBLE, Tgp_Pc_ArbeidsInkomen SINGLE, Tgp_Om TEXT);
INSERT INTO Tbl_Tariefgroep VALUES
  (1, 100, 1000, 2.0, 'Groep 1'),
  (2, 200, 1500, 3.0, 'Groep 2');

CREATE TABLE Tbl_Arbeidskorting (Jr_Fiscaal INTEGER, In_Aow YESNO, Bd_InkomenVan DOUBLE, Bd_InkomenTot DOUBLE, Bd_Basis DOUBLE, Pc_Korting SINGLE, Bd_Afslag DOUBLE);
INSERT INTO Tbl_Arbeidskorting VALUES
  (2024, FALSE, 0, 11490, 0, 8.425, 0),
  (2024, FALSE, 11490, 24820, 968, 31.433, 11490),
  (2024, FALSE, 24820, 39957, 5158, 2.471, 24820),
  (2024, FALSE, 39957, 124934, 5532, -6.51, 39957),
  (2024, TRUE, 0, 11490, 0, 4.318, 0),
  (2024, TRUE, 11490, 24820, 496, 16.108, 11490),
  (2024, TRUE, 24820, 39957, 2643, 1.266, 24820),
  (2024, TRUE, 39957, 124934, 2835, -3.336, 39957);

CREATE TABLE Tbl_Reiskosten (Tar_Jr_Fiscaal INTEGER, Rkn_In_OvVerkl YESNO, Rkn_An_KmVan BYTE, Rkn_Bd DOUBLE);
INSERT INTO Tbl_Reiskosten VALUES
  (2024, FALSE, 10, 500),
  (2024, FALSE, 15, 800),
  (2024, TRUE, 10, 400);

CREATE TABLE Tbl_OuderenToeslag (Tar_An_Inkomens INTEGER, Tar_Bd_Inkomen1Box1Vanaf DOUBLE, Tar_Bd_Inkomen1Box1Tot DOUBLE, Tar_Bd_Inkomen2Box1Vanaf DOUBLE, Tar_Bd_Inkomen2Box1Tot DOUBLE, Tar_Pc_Toeslag SINGLE, Tar_Bd_MaxToeslag DOUBLE);
INSERT INTO Tbl_OuderenToeslag VALUES
  (1, 0, 14000, 0, 0, 1.5, 700),
  (1, 14000, 0, 0, 0, 1.0, 300),
  (2, 0, 0, 0, 0, 0.5, 600);

-- Own-home value brackets; a positive Hwd_Bd_Max is a fixed sum plus Hwd_Pc of the part above Hwd_Bd_VanAf.
CREATE TABLE Tbl_Huurwaarde (Tar_Jr_Fiscaal INTEGER, Hwd_Bd_VanAf DOUBLE, Hwd_Pc SINGLE, Hwd_Bd_Max DOUBLE);
INSERT INTO Tbl_Huurwaarde VALUES
  (2024, 12500, 0.1, 0),
  (2024, 25000, 0.2, 0),
  (2024, 50000, 0.25, 0),
  (2024, 75000, 0.35, 0),
  (2024, 1310000, 2.35, 4585);

CREATE TABLE Tbl_Courtage (Fce_Bd_VanAf DOUBLE, Fce_Bd_Franchise DOUBLE, Fce_Bd_Vast DOUBLE, Fce_Pc SINGLE, Fce_Bd_Min DOUBLE);
INSERT INTO Tbl_Courtage VALUES
  (0, 0, 0, 1.2, 1500);

CREATE TABLE Tbl_Taxatie (Txi_Bd_VanAf DOUBLE, Txi_Bd_Franchise DOUBLE, Txi_Bd_Vast DOUBLE, Txi_Pc SINGLE, Txi_Bd_Min DOUBLE);
INSERT INTO Tbl_Taxatie VALUES
  (0, 0, 400, 0.05, 500),
  (500000, 0, 300, 0.06, 600);

CREATE TABLE Tbl_Notarisakte (Nak_Bd_VanAf DOUBLE, Nak_Bd_Minimum DOUBLE, Nak_Bd_Maximum DOUBLE, Nak_Bd_HypInschrijving DOUBLE);
INSERT INTO Tbl_Notarisakte VALUES
  (0, 600, 0, 100),
  (250000, 800, 900, 100);

-- Funds are numbered from 1 in ORDER BY MijId, Hypotheekvorm, FondsId; profiel and the HDN codes may be NULL.
CREATE TABLE Tbl_FondsRendement (MijId TEXT, Hypotheekvorm INTEGER, Omschrijving TEXT, FondsId TEXT, Code TEXT, Voorbeeld_Rendement SINGLE, Historisch_Rendement SINGLE, HistAfslag_Rendement SINGLE, Aankoopkosten SINGLE, Verkoopkosten SINGLE, Beheerskosten SINGLE, BeheerskostenMij SINGLE, BeheerskostenBeheerder SINGLE, BeheerskostenGarantie SINGLE, BeleggingDeposito SINGLE, ValutaRisicoDeposito SINGLE, BeleggingObligatie SINGLE, ValutaRisicoObligatie SINGLE, BeleggingVastgoed SINGLE, ValutaRisicoVastgoed SINGLE, BeleggingMix SINGLE, ValutaRisicoMix SINGLE, BeleggingAandelen SINGLE, ValutaRisicoAandelen SINGLE, BeleggingEmerging SINGLE, ValutaRisicoEmerging SINGLE, BonusFonds YESNO, profiel INTEGER, Cd_HDN_CodeFondsMij TEXT, Jr_EigenHistorie INTEGER, Cd_HDN_LX_CodeFondsMij TEXT, Pc_InlegDefault SINGLE);
INSERT INTO Tbl_FondsRendement VALUES
  ('AB', 10, 'Mixfonds', 'F1', 'MIX', 6.0, 5.5, 4.5, 0.5, 0.4, 0.8, 0.3, 0.3, 0.2, 10, 0, 30, 5, 10, 10, 50, 15, 0, 0, 0, 0, FALSE, 2, 'AB-MIX', 10, NULL, 100),
  ('AB', 10, 'Aandelenfonds', 'F2', 'AAN', 7.5, 7.0, 6.0, 0.5, 0.6, 1.0, 0.4, 0.4, 0.2, 0, 0, 0, 0, 0, 0, 0, 0, 90, 25, 10, 40, TRUE, NULL, NULL, 8, NULL, 100);

CREATE TABLE Tbl_Kinderbijslag (Tar_Jr_Fiscaal INTEGER, Kbs_An_Kinderen INTEGER, Kbs_Bd_Tm5 DOUBLE, Kbs_Bd_Tm11 DOUBLE, Kbs_Bd_Tm17 DOUBLE);
INSERT INTO Tbl_Kinderbijslag VALUES
  (2024, 0, 280, 340, 400);

CREATE TABLE Tbl_ZelfstandigenAftrek (Tar_Jr_Fiscaal INTEGER, Bd_Aftrek DOUBLE, Bd_Winst_Van DOUBLE, Bd_AfbouwPerJaar DOUBLE, Jr_AfbouwVanaf INTEGER, Jr_AfbouwTot INTEGER, Bd_AfbouwTot DOUBLE);
INSERT INTO Tbl_ZelfstandigenAftrek VALUES
  (2023, 5030, 0, 1280, 2023, 2027, 900),
  (2024, 3750, 0, 1280, 2023, 2027, 900);

CREATE TABLE Tbl_MeewerkAftrek (Tar_Jr_Fiscaal INTEGER, An_Uren_Van INTEGER, Pc_WinstAftrek SINGLE);
INSERT INTO Tbl_MeewerkAftrek VALUES
  (2024, 525, 1.25),
  (2024, 875, 2.0),
  (2024, 1225, 3.0),
  (2024, 1750, 4.0);

-- One row per start date; the newest Tar_Dt_Ingang is loaded and its Tar_Jr_Fiscaal becomes Jr_Fiscaal.
CREATE TABLE Tbl_Tarieven (Tar_Dt_Ingang DATE, Tar_Jr_Fiscaal INTEGER, Tar_An_SVW_Dagen INTEGER, Tar_Bd_AOW_Gehuwd DOUBLE, Tar_Bd_AOW_Ongehuwd DOUBLE, Tar_Bd_AOW_OngehuwdKind DOUBLE, Tar_Pc_AOW_Toeslag SINGLE, Tar_Dt_AOW_Toeslag DATE, Tar_Bd_AOW_KortingGrens DOUBLE, Tar_Bd_Anw DOUBLE, Tar_Bd_AnwKind DOUBLE, Tar_Bd_Anw_Wezen DOUBLE, Tar_Pc_Wia SINGLE, Tar_Bd_MinimumLoon DOUBLE, Tar_Pc_WW_Werkgever SINGLE, Tar_Pc_WW_Werknemer SINGLE, Tar_Bd_WW_MaxDagInkomen DOUBLE, Tar_Bd_WW_DagFranchise DOUBLE, Tar_Pc_ZFW_Werkgever SINGLE, Tar_Pc_ZFW_Werknemer SINGLE, Tar_Bd_ZFW_Nominaal DOUBLE, Tar_Pc_Overheveling SINGLE, Tar_Bd_OverhevelingMaxInk DOUBLE, Tar_Pc_Arbeidskosten SINGLE, Tar_Bd_ArbeidskostenMin DOUBLE, Tar_Bd_ArbeidskostenMax DOUBLE, Tar_Bd_ArbeidskostenInAktief DOUBLE, Tar_Bd_OuderenAftrek_Loongrens DOUBLE, Tar_Bd_OuderenAftrek1 DOUBLE, Tar_Bd_OuderenAftrek2 DOUBLE, Tar_Bd_AanvOuderenAftrek1 DOUBLE, Tar_Bd_AanvOuderenAftrek2 DOUBLE, Tar_Bd_MaxAftrek_Consumtief DOUBLE, Tar_Bd_MaxAftrek_Lijfrente DOUBLE, Tar_Bd_MaxPremieSpaar DOUBLE, Tar_Bd_MaxSpaarloon DOUBLE, Tar_Pc_VB SINGLE, Tar_Bd_VB_Franchise_Ongehuwd DOUBLE, Tar_Bd_VB_Franchise_Gehuwd DOUBLE, Tar_Pc_BtwHoog SINGLE, Tar_Pc_BtwLaag SINGLE, Tar_Pc_Overdrachtsbelasting SINGLE, Tar_Pc_OverdrachtsbelastingStarters SINGLE, Tar_Pc_OverdrachtsbelastingBeleggers SINGLE, Tar_Bd_KadastraalRechtMet DOUBLE, Tar_Bd_KadastraalRechtZonder DOUBLE, Tar_Bd_GeheelPerceel DOUBLE, Tar_Bd_GedeeldPerceel DOUBLE, Tar_Bd_Registratierecht DOUBLE, Tar_Pc_KortingHypAkte SINGLE, Tar_Bd_AOW_Franchise_Gehuwd DOUBLE, Tar_Bd_AOW_Franchise_Ongehuwd DOUBLE, Tar_Pc_ForDotatie SINGLE, Tar_Bd_ForDotatieMax DOUBLE, Tar_Bd_ZFW_MaxGrondslag DOUBLE, Tar_Pc_MaxLevensloop SINGLE, Tar_Lft_LevensloopUitzonderingVan INTEGER, Tar_Lft_LevensloopUitzonderingTot INTEGER, Tar_Dt_LevensloopPeildatum DATE, Tar_Pc_StaatsRente SINGLE, Tar_Bd_ModaalInkomen DOUBLE, Tar_Bd_JRU_Franchise DOUBLE, Tar_Bd_JRU_MaxPremiegrondslag DOUBLE, Tar_Pc_WGA_2Mnd SINGLE, Tar_Pc_WGA_Na2Mnd SINGLE, Tar_Pc_ProvisieStarterslening SINGLE, Tar_Pc_MkbWinstvrijstelling SINGLE, Tar_Bd_AOW_GehuwdVakantieToeslag DOUBLE, Tar_Bd_AOW_OngehuwdVakantieToeslag DOUBLE, Tar_Bd_AOW_OngehuwdKindVakantieToeslag DOUBLE, Tar_An_SVW_DagenUitkering INTEGER, Tar_An_Loontijdvak_Dagen INTEGER, Tar_Bd_AOW_Franchise_Gehuwd_Eindloon DOUBLE, Tar_Bd_AOW_Franchise_Ongehuwd_Eindloon DOUBLE, Tar_Pc_MaandlastStudielening15jr SINGLE, Tar_Pc_MaandlastStudielening35jr SINGLE, Tar_Pc_EindloonOpbouwMax SINGLE, Tar_Pc_MiddelloonOpbouwMax SINGLE, Tar_Bd_OverdrachtsbelastingStartersVrijstelling DOUBLE);
INSERT INTO Tbl_Tarieven VALUES
  ('2024-01-01', 2024, 261, 10290, 15102, 15102, 0, '2015-01-01', 0, 15102, 4400, 6200, 70, 26500, 2.64, 0, 256.54, 0, 6.57, 5.32, 0, 0, 0, 2, 200, 1500, 0, 20000, 1500, 750, 500, 250, 0, 34550, 0, 0, 0.7, 100000, 200000, 21, 9, 2, 0, 10.4, 150, 80, 70, 35, 0, 10, 17545, 17545, 9.44, 9632, 71628, 12, 56, 61, '2012-01-01', 2.5, 44000, 17545, 137800, 75, 70, 0.6, 13.31, 700, 980, 980, 261, 261, 15000, 15000, 0.75, 0.45, 1.657, 1.875, 510000);

CREATE TABLE Tbl_Heffingskorting (Tar_Jr_Fiscaal INTEGER, Tar_Bd_Basiskorting DOUBLE, Tar_Bd_BasisKortingNa65 DOUBLE, Tar_Dt_BasiskortingAfbouw DATE, Tar_An_BasiskortingAfbouw INTEGER, Tar_Dt_BasiskortingAfbouwVanaf DATE, Tar_Dt_BasiskortingAfbouwPeil DATE, Tar_Dt_BasiskortingAfbouwKind DATE, Tar_Bd_BasiskortingInkAfbouwVanaf DOUBLE, Tar_Bd_BasiskortingInkAfbouwMax DOUBLE, Tar_Pc_BasiskortingInkAfbouw SINGLE, Tar_Bd_BasiskortingInkAfbouwVanafNa65 DOUBLE, Tar_Bd_BasiskortingInkAfbouwMaxNa65 DOUBLE, Tar_Pc_BasiskortingInkAfbouwNa65 SINGLE, Tar_Bd_Arbeidskorting DOUBLE, Tar_Bd_Arbeidskorting57_59 DOUBLE, Tar_Bd_Arbeidskorting60_61 DOUBLE, Tar_Bd_Arbeidskorting62_64 DOUBLE, Tar_Bd_ArbeidskortingNa65 DOUBLE, Tar_Pc_ArbeidsKortingLaag SINGLE, Tar_Pc_VerlagingArbeidNa65 SINGLE, Tar_Pc_ArbeidsKortingHoog SINGLE, Tar_Pc_ArbeidsKortingHoog57_59 SINGLE, Tar_Pc_ArbeidsKortingHoog60_61 SINGLE, Tar_Pc_ArbeidsKortingHoog62_64 SINGLE, Tar_Pc_ArbeidsKortingHoogNa65 SINGLE, Tar_Bd_MaxArbeidsKortingLaag DOUBLE, Tar_Bd_ArbeidskortingGrens DOUBLE, Tar_Pc_ArbeidskortingGrens SINGLE, Tar_Bd_ArbeidskortingMaxMindering DOUBLE, Tar_Pc_ArbeidskortingGrensNa65 SINGLE, Tar_Bd_ArbeidskortingMaxMinderingNa65 DOUBLE, Tar_Bd_MinInkomen DOUBLE, Tar_Bd_KinderKorting DOUBLE, Tar_Bd_KinderKortingNa65 DOUBLE, Tar_Bd_MaxInkomenKinderKorting DOUBLE, Tar_Bd_CombinatieKorting DOUBLE, Tar_Bd_CombinatieKortingNa65 DOUBLE, Tar_Bd_MinInkomenCombinatieKorting DOUBLE, Tar_Bd_AanvCombinatieKorting DOUBLE, Tar_Bd_AanvCombinatieKortingNa65 DOUBLE, Tar_Bd_AanvCombinatieKortingMax DOUBLE, Tar_Bd_AanvCombinatieKortingMaxNa65 DOUBLE, Tar_Pc_AanvCombinatieKorting SINGLE, Tar_Pc_AanvCombinatieKortingNa65 SINGLE, Tar_Bd_OuderKorting DOUBLE, Tar_Bd_OuderKortingNa65 DOUBLE, Tar_Bd_AanvOuderKorting DOUBLE, Tar_Bd_AanvOuderKortingNa65 DOUBLE, Tar_Pc_AanvOuderKorting SINGLE, Tar_Pc_AanvOuderKortingNa65 SINGLE, Tar_Bd_OuderenKorting DOUBLE, Tar_Bd_MaxInkomenOuderenKorting DOUBLE, Tar_Pc_AfbouwOuderenKorting SINGLE, Tar_Pc_MaxKinderKorting SINGLE, Tar_Pc_MaxKinderKortingNa65 SINGLE, Tar_Bd_LaagInkomenKinderKorting DOUBLE, Tar_Bd_AlleenstaandeOuderenKorting DOUBLE, Tar_Bd_KinderToeslag_Box1 DOUBLE, Tar_Pc_KinderToeslag_Box1 SINGLE, Tar_Bd_KindBudgetGrens DOUBLE, Tar_Pc_KindBudgetGrens SINGLE, Tar_Bd_KindBudget1Kind DOUBLE, Tar_Bd_KindBudget2Kind DOUBLE, Tar_Bd_KindBudget3Kind DOUBLE, Tar_Bd_KindBudget4Kind DOUBLE, Tar_Bd_KindBudget5Kind DOUBLE, Tar_Bd_KindBudget6Kind DOUBLE, Tar_Bd_KindBudget1215 DOUBLE, Tar_Bd_KindBudget1617 DOUBLE, Tar_Bd_KindBudgetOuderkop DOUBLE, Tar_Bd_DoorwerkDrempel DOUBLE, Tar_Bd_DoorwerkMax DOUBLE, Tar_Pc_Doorwerk62 SINGLE, Tar_Pc_Doorwerk63 SINGLE, Tar_Pc_Doorwerk64 SINGLE, Tar_Pc_Doorwerk65 SINGLE, Tar_Pc_Doorwerk66 SINGLE, Tar_Pc_Doorwerk67 SINGLE, Tar_Bd_OuderenKortingMaxInkomen DOUBLE, Tar_Bd_Werkbonus DOUBLE, Tar_Bd_WerkbonusGrens1 DOUBLE, Tar_Bd_WerkbonusGrens2 DOUBLE, Tar_Pc_WerkbonusGrens1 SINGLE, Tar_Pc_WerkbonusGrens2 SINGLE);
INSERT INTO Tbl_Heffingskorting VALUES
  (2024, 3362, 1735, '2009-01-01', 15, '1972-01-01', '2009-01-01', '2009-01-01', 24812, 75518, 6.63, 24812, 75518, 3.42, 5532, 5532, 5532, 5532, 2835, 8.425, 4.318, 31.433, 31.433, 31.433, 31.433, 16.108, 968, 39957, 6.51, 5532, 3.336, 2835, 5000, 0, 0, 0, 0, 0, 6073, 0, 0, 2950, 1523, 11.45, 5.91, 0, 0, 0, 0, 0, 0, 2010, 44770, 15, 0, 0, 0, 524, 0, 0, 28406, 6.75, 2511, 5022, 7533, 10044, 12555, 15066, 703, 936, 3389, 10000, 50000, 1, 2, 3, 4, 5, 6, 44770, 500, 10000, 20000, 10, 5);

-- Mortgage-interest deduction phased down from 52 in 2014 by 0.5 a year, by 3 a year from 2020, to 38 from 2023.
CREATE TABLE Tbl_Box1 (Tar_Jr_Fiscaal INTEGER, Tar_Bd_VrijstellingKapitaal DOUBLE, Tar_Bd_VrijstellingKapitaal_15jaar DOUBLE, Tar_Jr_AfbouwHypRenteAftrek INTEGER, Tar_Pc_AfbouwHypRenteAftrek SINGLE, Tar_Pc_AfbouwHypRenteAftrekTot SINGLE, Tar_Pc_AfbouwHypRenteAftrekVanaf SINGLE, Tar_Jr_AfbouwNihilSchuldAftrek INTEGER, Tar_Pc_AfbouwNihilSchuldAftrek SINGLE, Tar_Jr_AfbouwVersneldHypRenteAftrek INTEGER, Tar_Pc_AfbouwVersneldHypRenteAftrek SINGLE, Tar_Jr_AfbouwEinde INTEGER);
INSERT INTO Tbl_Box1 VALUES
  (2024, 172000, 123000, 2014, 0.5, 38, 52, 2019, 3.33, 2020, 3, 2023);

CREATE TABLE Tbl_Box3 (Tar_Jr_Fiscaal INTEGER, Tar_Bd_Drempel DOUBLE, Tar_Bd_AlgemeneVermogensvrijeVoet DOUBLE, Tar_Bd_KinderToeslag DOUBLE, Tar_Bd_MaxGrondslag DOUBLE, Tar_Bd_VrijstellingKapitaal DOUBLE, Tar_Pc_Belastingheffing SINGLE, Tar_Pc_ForfaitairRendementSpaar SINGLE, Tar_Pc_ForfaitairRendementBelegging SINGLE, Tar_Pc_ForfaitairRendementSchulden SINGLE);
INSERT INTO Tbl_Box3 VALUES
  (2024, 3700, 57000, 0, 20000, 0, 36, 1.03, 6.04, 2.47);

-- Insurance constants.
CREATE TABLE Tbl_Constants (Tar_Jr_Fiscaal INTEGER, Tar_Bd_SchenkingsVrijstelling DOUBLE, Tar_Bd_Kosten_Fortuin DOUBLE, Tar_Bd_Kosten_Fortuin_Personeel DOUBLE, Tar_Bd_Min_HLV_Maand DOUBLE, Tar_Bd_Max_HLV_Maand DOUBLE, Tar_Bd_Kosten_Overbrugging DOUBLE, Tar_Bd_Max_Provisie DOUBLE, Tar_Bd_Min_Verzekerd_Bedrag DOUBLE, Tar_Bd_Kosten_ExtraRuimte_Laag DOUBLE, Tar_Bd_Kosten_ExtraRuimte_Hoog DOUBLE, Tar_Bd_Min_Limiet_ExtraRuimte DOUBLE, Tar_Bd_Omslagpunt_ExtraRuimte DOUBLE, Tar_Bd_Max_Premie_GemengdeVerzekering DOUBLE, Tar_Bd_Min_Doelvermogen_PVP DOUBLE, Tar_Bd_Min_Poliskosten DOUBLE, Tar_Bd_Max_Poliskosten DOUBLE, Tar_Bd_Poliskosten_Spaar1Leven DOUBLE, Tar_Bd_Poliskosten_Spaar2Leven DOUBLE, Tar_Bd_Max_VoorlopigeUitkering DOUBLE, Tar_Bd_Max_VoorlopigeDekking DOUBLE, Tar_Bd_Max_VoorlopigOverlijdensRisico DOUBLE, Tar_Bd_Min_Artsenkeuring DOUBLE, Tar_Bd_Max_Artsenkeuring DOUBLE, Tar_Bd_Min_Internistenkeuring DOUBLE, Tar_Bd_Max_Internistenkeuring DOUBLE, Tar_Bd_Min_InternistenUitgebreid DOUBLE, Tar_Bd_Aidskeuring DOUBLE, Tar_Bd_VerzekerdBedragOpstal DOUBLE, Tar_Bd_Min_EigenRisico DOUBLE, Tar_Bd_Max_EigenRisico DOUBLE, Tar_Bd_EenheidDekking TEXT, Tar_Bd_LaagPremie_Hout DOUBLE, Tar_Bd_LaagPremie_Beton DOUBLE, Tar_Bd_LaagPremie_Nieuwbouw DOUBLE, Tar_Bd_HoogPremie_Hout DOUBLE, Tar_Bd_HoogPremie_Beton DOUBLE, Tar_Bd_HoogPremie_Nieuwbouw DOUBLE, Tar_Bd_Max_MeeFinancieren_HLV DOUBLE, Tar_Bd_Min_PremiePVP DOUBLE, Tar_Bd_PremieOpslagPVP DOUBLE, Tar_Cd_Valuta INTEGER);
INSERT INTO Tbl_Constants VALUES
  (2024, 6633, 250, 150, 10, 5000, 300, 3000, 10000, 50, 100, 5000, 25000, 2000, 5000, 25, 100, 35, 45, 50000, 250000, 150000, 100000, 250000, 250000, 500000, 500000, 200000, 300000, 0, 500, 'promille', 0.6, 0.4, 0.35, 1.2, 0.8, 0.7, 10000, 250, 5, 1);

CREATE TABLE Tbl_Koopsubsidie (Tar_Bd_MaxVermogen DOUBLE, Tar_Bd_MaxKoopsom DOUBLE, Tar_Bd_MaxHypotheek DOUBLE, Tar_Pc_Fisc65Boven SINGLE, Tar_Pc_Fisc65Onder SINGLE, Tar_Pc_FiscBoven SINGLE, Tar_Pc_FiscOnder SINGLE, Tar_Bd_FiscEffectGrens DOUBLE);
INSERT INTO Tbl_Koopsubsidie VALUES
  (40000, 200000, 180000, 19.2, 36.97, 49.5, 36.97, 75518);

CREATE TABLE Tbl_KoopsubsidieOpslag (Bd_Inkomen DOUBLE, Lft BYTE, Pc_Opslag SINGLE);
INSERT INTO Tbl_KoopsubsidieOpslag VALUES
  (0, 30, 0.5),
  (30000, 30, 0.3);

CREATE TABLE Tbl_WGA_Aanvullend (Pc_AO SINGLE, Pc_Uitkering SINGLE);
INSERT INTO Tbl_WGA_Aanvullend VALUES
  (35, 28),
  (80, 70);

CREATE TABLE Tbl_OverdrachtErfpacht (Van INTEGER, Tot INTEGER, Factor SINGLE);
INSERT INTO Tbl_OverdrachtErfpacht VALUES
  (1, 2, 0.95),
  (3, 10, 0.9),
  (11, 100, 0.8);

CREATE TABLE Tbl_Jaarruimte (Tar_Jr_Fiscaal INTEGER, Tar_Pc_Premiegrondslag SINGLE, Tar_Pc_Pensioenaangroei SINGLE);
INSERT INTO Tbl_Jaarruimte VALUES
  (2024, 30, 1.875);

-- NHG norm period 2024-01: the allowed housing-cost % per rate and income from Bd_Inkomen up, box 1 and box 3.
CREATE TABLE Tbl_Nhg_FinLast (Jr_Norm INTEGER, Mnd_Norm BYTE, Cd_BelastingBox BYTE, Pc_Rente SINGLE, Bd_Inkomen DOUBLE, Pc_FinLast SINGLE);
INSERT INTO Tbl_Nhg_FinLast VALUES
  (2024, 1, 1, 3.0, 20000, 20),
  (2024, 1, 1, 3.0, 30000, 22),
  (2024, 1, 1, 4.0, 20000, 21),
  (2024, 1, 1, 4.0, 30000, 23.5),
  (2024, 1, 3, 3.0, 20000, 18),
  (2024, 1, 3, 3.0, 30000, 20),
  (2024, 1, 3, 4.0, 20000, 19),
  (2024, 1, 3, 4.0, 30000, 21);

CREATE TABLE Tbl_Nhg_FinLast65 (Jr_Norm INTEGER, Mnd_Norm BYTE, Cd_BelastingBox BYTE, Pc_Rente SINGLE, Bd_Inkomen DOUBLE, Pc_FinLast SINGLE);
INSERT INTO Tbl_Nhg_FinLast65 VALUES
  (2024, 1, 1, 3.0, 20000, 25),
  (2024, 1, 1, 4.0, 20000, 26),
  (2024, 1, 3, 3.0, 20000, 23),
  (2024, 1, 3, 4.0, 20000, 24);

CREATE TABLE Tbl_Nhg_Studielening (Jr_Norm INTEGER, Mnd_Norm BYTE, Pc_RenteVanaf SINGLE, Pc_RenteTot SINGLE, Pc_Studielening15jr SINGLE, Pc_Studielening35jr SINGLE);
INSERT INTO Tbl_Nhg_Studielening VALUES
  (2024, 1, 0, 1, 0.6, 0.3),
  (2024, 1, 1, 99, 0.75, 0.45);

CREATE TABLE Tbl_Nhg_Tarieven (Jr_Norm INTEGER, Mnd_Norm BYTE, Bd_MaxKosten DOUBLE, Bd_MaxKostenEBV DOUBLE, Bd_Provisie DOUBLE, Pc_Provisie SINGLE, Pc_BijtelBestaand SINGLE, Pc_BijtelBestaandEBV SINGLE, Pc_BijtelNieuw SINGLE, Pc_BijtelNieuwEBV SINGLE, Pc_MaxAflosvrij SINGLE, Pc_BijleenRegeling SINGLE, Bd_VrijstellingEBV DOUBLE, Bd_VrijstellingEnergieNeutraal DOUBLE, Bd_VrijstellingNulOpDeMeter DOUBLE, Bd_MaxKostenOversluiten DOUBLE, Pc_OpslagWoonquote SINGLE, Bd_OpslagInkomenMin DOUBLE, Bd_OpslagInkomenMax DOUBLE, Bd_EbvInkomenMin DOUBLE, Bd_MaxInkomenSRR DOUBLE, In_AlimentatieAchteraf YESNO, Pc_BijkomendeKosten SINGLE, Pc_Studielening15jr SINGLE, Pc_Studielening35jr SINGLE);
INSERT INTO Tbl_Nhg_Tarieven VALUES
  (2024, 1, 435000, 461100, 25, 0.6, 6, 6, 2, 2, 50, 100, 9000, 15000, 27000, 435000, 1, 30000, 50000, 33000, 50000, TRUE, 6, 0.75, 0.45);

-- GHF norm period; its Jr_Norm/Mnd_Norm rows are what HasNormjaar and HasNormmaand count.
CREATE TABLE Tbl_GhfTarieven (Jr_Norm INTEGER, Mnd_Norm BYTE, Pc_MaxOnderpand SINGLE, Pc_MaxOnderpandEBV SINGLE, Bd_VrijstellingEBV DOUBLE, Bd_VrijstellingEnergieNeutraal DOUBLE, Bd_EbvInkomenMin DOUBLE, Pc_OpslagWoonquoteTweeverdieners SINGLE);
INSERT INTO Tbl_GhfTarieven VALUES
  (2024, 1, 100, 106, 9000, 15000, 33000, 1);

CREATE TABLE Tbl_Chf_Factor (Lft BYTE, Pc_Rente SINGLE, Bd_Inkomen DOUBLE, Pc_Factor SINGLE);
INSERT INTO Tbl_Chf_Factor VALUES
  (0, 3.0, 20000, 4.0),
  (0, 3.0, 40000, 4.5),
  (0, 5.0, 20000, 3.5),
  (65, 3.0, 20000, 3.0);

-- GHF lender rules: lender (Cd_Mij, "XX" for every lender) and arrangement (0 for every arrangement).
CREATE TABLE Tbl_GhfInkomensvorm (Cd_Inkomensvorm INTEGER, Om_Inkomensvorm TEXT);
INSERT INTO Tbl_GhfInkomensvorm VALUES
  (1, 'Inkomen uit arbeid'),
  (2, 'Winst uit onderneming');

CREATE TABLE Tbl_Mij_GhfToetsinkomen (Cd_Mij TEXT, Cd_Arrangement SHORT, Cd_Inkomensvorm INTEGER, Cd_InkomenSpec SHORT, Pc_Meetellen SINGLE);
INSERT INTO Tbl_Mij_GhfToetsinkomen VALUES
  ('AB', 0, 1, 0, 100),
  ('AB', 0, 2, 0, 70),
  ('AB', 5, 2, 0, 80),
  ('XX', 0, 2, 0, 90);

CREATE TABLE Tbl_GhfInkomensonderdeel (Cd_InkomenOnderdeel INTEGER, Om_InkomenOnderdeel TEXT);
INSERT INTO Tbl_GhfInkomensonderdeel VALUES
  (1, 'Overwerk'),
  (8, 'Provisie');

CREATE TABLE Tbl_Mij_GhfBeperkingInkomen (Cd_Mij TEXT, Cd_Arrangement SHORT, Cd_InkomenOnderdeel INTEGER, Cd_Beperking INTEGER, Pc_MaxMeetellen SINGLE, Pc_Meetellen SINGLE);
INSERT INTO Tbl_Mij_GhfBeperkingInkomen VALUES
  ('AB', 0, 1, 1, 20, 50),
  ('AB', 5, 1, 2, 10, 75),
  ('AB', 0, 8, 3, 25, 60),
  ('CD', 0, 8, 3, 25, 100);

CREATE TABLE Tbl_Mij_GhfToetsInfo (Cd_Mij TEXT, Cd_Arrangement SHORT, In_ErfpachtAchteraf YESNO, In_AlimentatieAchteraf YESNO, In_VermogenAchteraf YESNO, Pc_VermogenMeetellen SINGLE, Bd_MinKredietsom DOUBLE, In_WoonquoteTweeverdieners YESNO, Bd_OndergrensWoonquoteTweeverdieners DOUBLE, Bd_Administratiekosten DOUBLE, In_Aanvangsstorting YESNO, In_VrijstellingEBV YESNO, In_WerkelijkeLooptijd YESNO, In_GemiddeldeLooptijd YESNO, In_OpslagWoonquote YESNO, In_OpgebouwdeWaarde YESNO, In_Box3Oversluiten YESNO, Cd_GemiddeldResultaat INTEGER, In_ToetsinkomenUwv YESNO, In_Perspectiefverklaring YESNO, In_Werkgeversverklaring YESNO, In_InkomensverklaringOndernemerNHG YESNO, In_InkomensverklaringOndernemerGHF YESNO, In_ArbeidsmarktscanGHF YESNO, In_ArbeidsmarktscanNHG YESNO, In_ToetsingAflossingsvrijBox3 YESNO, In_EBV YESNO, In_EBB YESNO);
INSERT INTO Tbl_Mij_GhfToetsInfo VALUES
  ('AB', 0, FALSE, TRUE, FALSE, 50, 2500, TRUE, 15000, 500, FALSE, TRUE, TRUE, FALSE, FALSE, FALSE, FALSE, 2, FALSE, TRUE, FALSE, FALSE, FALSE, FALSE, FALSE, FALSE, TRUE, FALSE),
  ('AB', 5, FALSE, TRUE, FALSE, 50, 2500, TRUE, 15000, 500, FALSE, TRUE, TRUE, FALSE, FALSE, FALSE, FALSE, 2, TRUE, FALSE, FALSE, FALSE, FALSE, FALSE, FALSE, FALSE, TRUE, FALSE),
  ('XX', 0, FALSE, TRUE, FALSE, 50, 2500, TRUE, 15000, 500, FALSE, TRUE, TRUE, FALSE, FALSE, FALSE, FALSE, 2, FALSE, FALSE, TRUE, FALSE, FALSE, FALSE, FALSE, FALSE, TRUE, FALSE);

CREATE TABLE Tbl_Mij_GhfNormOnderpand (Cd_Mij TEXT, Cd_Arrangement SHORT, Cd_Norm INTEGER, Pc_Norm SINGLE, Pc_NormAlternatief SINGLE, Cd_MwNieuwbouw SHORT, Pc_NormRestschuld SINGLE, In_NhgVolgend YESNO, Pc_NormRestschuldAlternatief SINGLE, Pc_MaxRenteverlies SINGLE);
INSERT INTO Tbl_Mij_GhfNormOnderpand VALUES
  ('AB', 0, 2, 100, 90, 0, 0, FALSE, 0, 0);

CREATE TABLE Tbl_Mij_Kredietnorm (Cd_Mij TEXT, Pc_OverwerkMeetellen SINGLE, Cd_TijdelijkDienstverband INTEGER, In_OndernemingMeetellen YESNO, Cd_WiaUitkering INTEGER, Pc_WiaUitkering SINGLE, In_KoopwoningMinimaalBasishuur YESNO, Bd_HuurlastMinimaal DOUBLE, Cd_AfrondingLeefnorm INTEGER, Pc_WgaUitkering SINGLE, Pc_IvaUitkering SINGLE, Pc_WazUitkering SINGLE);
INSERT INTO Tbl_Mij_Kredietnorm VALUES
  ('AB', 50, 1, TRUE, 1, 70, TRUE, 450, 1, 70, 75, 70),
  ('XX', 100, 2, FALSE, 2, 100, FALSE, 400, 2, 100, 100, 100);

CREATE TABLE Tbl_Mij_Kredietgrens (Cd_Mij TEXT, Cd_Product INTEGER, Bd_Minimum DOUBLE, Bd_Maximum DOUBLE);
INSERT INTO Tbl_Mij_Kredietgrens VALUES
  ('AB', 1, 0, 50000),
  ('CD', 1, 0, 10000),
  ('XX', 1, 0, 25000);

CREATE TABLE Tbl_Mij_GhfKrediettoetsing (Cd_Mij TEXT, Cd_Arrangement SHORT, Cd_Kredietvorm INTEGER, Cd_Toetsmethode INTEGER);
INSERT INTO Tbl_Mij_GhfKrediettoetsing VALUES
  ('AB', 0, 1, 2),
  ('XX', 0, 1, 1),
  ('XX', 0, 2, 7);

-- Lender housing-cost ratios (GetWoonquote).
CREATE TABLE Tbl_Mij_FinLast (Cd_Maatschappij TEXT, Bd_Van DOUBLE, Pc_Rente SINGLE, Lft BYTE, Pc_Woonlast SINGLE);
INSERT INTO Tbl_Mij_FinLast VALUES
  ('AB', 0, 3.0, 30, 25),
  ('AB', 40000, 3.0, 30, 27),
  ('AB', 40000, 4.5, 30, 28);
