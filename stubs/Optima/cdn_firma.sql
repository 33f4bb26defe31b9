-- Stand-in for the Optima ERP company database (schema cdn), written for this project:
-- only the tables and columns the program and its Optima stand-in use. Re-runnable.
DROP SCHEMA IF EXISTS cdn CASCADE;
CREATE SCHEMA cdn;

CREATE TABLE cdn.Operatorzy (
  Ope_OpeID serial PRIMARY KEY,
  Ope_Kod   text NOT NULL UNIQUE,
  Ope_Haslo text NOT NULL DEFAULT '');

CREATE TABLE cdn.Kontrahenci (
  Knt_KntID  serial PRIMARY KEY,
  Knt_Kod    text NOT NULL UNIQUE,
  Knt_Nazwa1 text NOT NULL DEFAULT '',
  Knt_NipKraj text NOT NULL DEFAULT '',
  Knt_Export int NOT NULL DEFAULT 0);

CREATE TABLE cdn.Towary (
  Twr_TwrId serial PRIMARY KEY,
  Twr_Kod   text NOT NULL UNIQUE);

CREATE TABLE cdn.DokDefinicje (
  DDf_DDfID serial PRIMARY KEY,
  DDf_Symbol text NOT NULL,
  DDf_Nieaktywna int NOT NULL DEFAULT 0);

CREATE TABLE cdn.WalNazwy (
  WNa_WNaID serial PRIMARY KEY,
  WNa_Symbol text NOT NULL UNIQUE,
  WNa_Nieaktualizowana int NOT NULL DEFAULT 0);

CREATE TABLE cdn.DefAtrybuty (
  DeA_DeAID serial PRIMARY KEY,
  DeA_Kod   text NOT NULL UNIQUE);

-- Saved documents (headers), their elements and the attributes of both.
CREATE TABLE cdn.TraNag (
  TrN_TrNID serial PRIMARY KEY,
  TrN_DDfId int NOT NULL REFERENCES cdn.DokDefinicje,
  TrN_TypDokumentu int NOT NULL,
  TrN_Rodzaj int NOT NULL,
  TrN_NumerNr int NOT NULL,
  TrN_NumerPelny text NOT NULL,
  TrN_NumerObcy text,
  TrN_DataWys date NOT NULL,
  TrN_DataSprzedazy date,
  TrN_PodID int NOT NULL REFERENCES cdn.Kontrahenci,
  TrN_PodNazwa1 text,
  TrN_PodNipKraj text,
  TrN_OdbID int REFERENCES cdn.Kontrahenci,
  TrN_OdbNazwa1 text,
  TrN_OdbNipKraj text,
  TrN_Export int NOT NULL DEFAULT 0,
  TrN_Waluta text NOT NULL DEFAULT 'PLN',
  TrN_Uwagi text,
  TrN_Bufor int NOT NULL DEFAULT 0,
  TrN_TypNB int NOT NULL DEFAULT 1);

CREATE TABLE cdn.TraElem (
  TrE_TrEID serial PRIMARY KEY,
  TrE_TrNId int NOT NULL REFERENCES cdn.TraNag ON DELETE CASCADE,
  TrE_Lp int NOT NULL,
  TrE_TwrId int NOT NULL REFERENCES cdn.Towary,
  TrE_Ilosc numeric NOT NULL DEFAULT 0,
  TrE_Cena0WD numeric NOT NULL DEFAULT 0,
  TrE_Opis text);

CREATE TABLE cdn.DokAtrybuty (
  DAt_DAtID serial PRIMARY KEY,
  DAt_TrNID int REFERENCES cdn.TraNag ON DELETE CASCADE,
  DAt_TrEID int REFERENCES cdn.TraElem ON DELETE CASCADE,
  DAt_DeAID int NOT NULL REFERENCES cdn.DefAtrybuty,
  DAt_WartoscTxt text);

INSERT INTO cdn.Operatorzy (Ope_Kod, Ope_Haslo) VALUES ('ADMIN', '');

INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_NipKraj, Knt_Export) VALUES
  ('!NIEOKREŚLONY!', 'Kontrahent jednorazowy', '', 0),
  ('KLIENT1', 'Przedsiębiorstwo Handlowo-Usługowe „Stalmet” Sp. z o.o.', '', 0),
  ('KLIENT2', 'Müller Stahlhandel GmbH', 'DE', 10),
  ('ODBIORCA1', 'Zakład Obróbki Metali Żelaznych S.A.', '', 0);

INSERT INTO cdn.Towary (Twr_Kod) VALUES
  ('99999BS'),
  ('99999BR'),
  ('99999BW'),
  ('TOWAR1'),
  ('Kod w Optimie');

INSERT INTO cdn.DokDefinicje (DDf_Symbol) VALUES
  ('RO');

INSERT INTO cdn.WalNazwy (WNa_Symbol) VALUES
  ('PLN'), ('EUR'), ('USD');

INSERT INTO cdn.DefAtrybuty (DeA_Kod) VALUES
  ('Tydzień wykonania'),
  ('GATUNEK/GRADE'),
  ('WYM1_ZEWN'),
  ('WYM1_WEWN'),
  ('WYM1_DLUG'),
  ('WYM2_ZEWN'),
  ('WYM2_WEWN'),
  ('WYM2_DLUG'),
  ('WYM3_ZEWN'),
  ('WYM3_WEWN'),
  ('WYM3_DLUG'),
  ('WAGA/WEIGHT'),
  ('WAGA_JEDNOSTKOWA');
