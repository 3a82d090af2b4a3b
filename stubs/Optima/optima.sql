-- Stand-in for the Optima ERP database (not the real program): the few cdn tables the stand-in API uses, with a new company's seed rows.
CREATE SCHEMA IF NOT EXISTS cdn;

CREATE TABLE IF NOT EXISTS cdn.Kontrahenci (
    Knt_KntId serial PRIMARY KEY,
    Knt_Kod varchar(50) UNIQUE NOT NULL,
    Knt_Nazwa1 varchar(255) NOT NULL DEFAULT '',
    Knt_NipKraj varchar(5) NOT NULL DEFAULT '',
    Knt_Export int NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS cdn.DokDefinicje (
    DDf_DDfId serial PRIMARY KEY,
    DDf_Symbol varchar(10) NOT NULL,
    DDf_Nieaktywna int NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS cdn.Towary (
    Twr_TwrId serial PRIMARY KEY,
    Twr_Kod varchar(50) UNIQUE NOT NULL,
    Twr_Nazwa varchar(255) NOT NULL DEFAULT ''
);

CREATE TABLE IF NOT EXISTS cdn.DefAtrybuty (
    DeA_DeAId serial PRIMARY KEY,
    DeA_Kod varchar(50) UNIQUE NOT NULL
);

CREATE TABLE IF NOT EXISTS cdn.TraNag (
    TrN_TrNId serial PRIMARY KEY,
    TrN_DDfId int,
    TrN_NumerNr int,
    TrN_NumerPelny varchar(30),
    TrN_NumerObcy varchar(256),
    TrN_Rodzaj int,
    TrN_TypDokumentu int,
    TrN_DataWys date,
    TrN_DataSprzedazy date,
    TrN_PodId int,
    TrN_PodNazwa1 varchar(255),
    TrN_PodNipKraj varchar(5),
    TrN_OdbId int,
    TrN_OdbNazwa1 varchar(255),
    TrN_OdbNipKraj varchar(5),
    TrN_Export int,
    TrN_TypNB int,
    TrN_SplitPay int,
    TrN_Bufor int,
    TrN_Uwagi text
);

CREATE TABLE IF NOT EXISTS cdn.TraElem (
    TrE_TrEId serial PRIMARY KEY,
    TrE_TrNId int REFERENCES cdn.TraNag,
    TrE_Lp int,
    TrE_TwrId int,
    TrE_TwrKod varchar(50),
    TrE_TwrNazwa varchar(255),
    TrE_Opis text,
    TrE_Ilosc numeric,
    TrE_Cena numeric,
    TrE_Stawka numeric,
    TrE_Flaga int
);

CREATE TABLE IF NOT EXISTS cdn.DokAtrybuty (
    DAt_DAtId serial PRIMARY KEY,
    DAt_TrNId int REFERENCES cdn.TraNag,
    DAt_DeAId int,
    DAt_Kod varchar(50),
    DAt_WartoscTxt varchar(1024)
);

INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1)
SELECT '!NIEOKREŚLONY!', 'Kontrahent jednorazowy'
WHERE NOT EXISTS (SELECT 1 FROM cdn.Kontrahenci WHERE Knt_Kod = '!NIEOKREŚLONY!');

INSERT INTO cdn.DokDefinicje (DDf_Symbol, DDf_Nieaktywna)
SELECT 'FA', 0
WHERE NOT EXISTS (SELECT 1 FROM cdn.DokDefinicje WHERE DDf_Symbol = 'FA');
