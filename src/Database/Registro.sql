-- Registro delle aziende (DB\<NomeDbRegistro> di IniDasm.xml): elenco aziende, versione, log errori.
-- Testo SQL trasformato in file dalla build (Database.targets, sqlite3). Tipi dichiarati con i nomi Jet;
-- i campi Sì/No valgono -1/0.

-- Elenco aziende (frmElencoAziende, frmDatiAzienda). tipoRAI: 'C', oppure 'A'/'C'/'R' per l'azienda 0152.
CREATE TABLE AZIENDE (
  CodAzienda      TEXT(4) NOT NULL,
  RagioneSociale  TEXT(50),
  UltimoMese      TEXT(2),
  UltimoAnno      TEXT(4),
  tipoRAI         TEXT(1) NOT NULL DEFAULT 'C',
  CONSTRAINT pkAziende PRIMARY KEY (CodAzienda, tipoRAI)
);

-- Versione degli archivi: una sola riga, riscritta da IsInvalidDbRegistro e da AggiornaVersioneArchivi.
CREATE TABLE VERSIONE (
  Major     LONG,
  Minor     LONG,
  Revision  LONG
);
INSERT INTO VERSIONE (Major, Minor, Revision) VALUES (6, 0, 1);

-- Log degli errori (Generic.RegistraErrore, frmInviaSegnalazioni).
CREATE TABLE ERRORI (
  Data          DATETIME,
  Cod_azienda   TEXT(10),
  versioneDASM  TEXT(8),
  Modulo        TEXT(50),
  Descr_Evento  TEXT(100),
  Cod_Errore    LONG,
  Desc_Errore   MEMO,
  IDPeriodo     LONG
);
