-- Archivio di base (Template\dbNORLEBEXBase.mdb): lo schema completo di un archivio azienda alla
-- versione 06.00.01. Una nuova azienda è una copia di questo file (frmDatiAzienda); le tabelle di
-- riferimento (TabW*, TAB_EVENTIGS) sono rilette da qui da AggiornamentiArchvio.AggiornaTabelleBase.
-- Testo SQL trasformato in file dalla build (Database.targets, sqlite3). Tipi dichiarati con i nomi Jet
-- (COUNTER scritto INTEGER PRIMARY KEY AUTOINCREMENT); i campi Sì/No valgono -1/0; le date di persone e
-- contratti sono testo gg/mm/aaaa.

-- ============================================================================================
-- Azienda e periodi
-- ============================================================================================

-- Una sola riga, aggiornata senza WHERE. Versione nella forma di GetAppVersion.
CREATE TABLE AZIENDA (
  Cod_Azienda        TEXT(4),
  Ragione_Sociale1   TEXT(35),
  Ragione_Sociale2   TEXT(35),
  P_IVA              TEXT(11),
  Cod_Fiscale        TEXT(16),
  flNO_PIVA          YESNO DEFAULT 0,
  Indirizzo          TEXT(30),
  Cap                TEXT(5),
  Localita           TEXT(25),
  Provincia          TEXT(2),
  Indirizzo_PEC      TEXT(47),
  Versione           TEXT(8),
  referente_azienda  TEXT(30),
  Prefisso           TEXT(4),
  Telefono           TEXT(9)
);
INSERT INTO AZIENDA (Cod_Azienda, Ragione_Sociale1, Ragione_Sociale2, P_IVA, Cod_Fiscale, flNO_PIVA,
  Indirizzo, Cap, Localita, Provincia, Indirizzo_PEC, Versione, referente_azienda, Prefisso, Telefono)
  VALUES ('', '', '', '', '', 0, '', '', '', '', '', '06.00.01', '', '', '');

-- Un periodo di denuncia per riga. Cod_Contribuzione 99 = Gestione Separata.
CREATE TABLE STORICO_AZ (
  ID_Periodo            INTEGER PRIMARY KEY AUTOINCREMENT,
  Anno_Rif              LONG,
  Mese_Rif              LONG,
  flGP                  YESNO DEFAULT 0,
  flGS                  YESNO DEFAULT 0,
  Cod_Contribuzione     LONG DEFAULT 0,
  Cod_Contratto         LONG DEFAULT 0,
  flDecontribuzioneSud  YESNO DEFAULT 0,
  flImportGS            YESNO DEFAULT 0,
  flImportGP            YESNO DEFAULT 0
);
CREATE UNIQUE INDEX uxStoricoAzPeriodo ON STORICO_AZ (Anno_Rif, Mese_Rif);

-- ============================================================================================
-- Collaboratori
-- ============================================================================================

CREATE TABLE DIPENDENTI (
  id_Dipendente      INTEGER PRIMARY KEY AUTOINCREMENT,
  Cod_fiscale        TEXT(16),
  Cognome            TEXT(25),
  Nome               TEXT(15),
  Data_nascita       TEXT(10),
  Loc_nascita        TEXT(25),
  Prov_nascita       TEXT(2),
  Sesso              TEXT(1),
  Indirizzo          TEXT(40),
  Loc_residenza      TEXT(25),
  Prov_residenza     TEXT(2),
  Cap_residenza      TEXT(5),
  Nazione_residenza  TEXT(25),
  MatricolaAz        TEXT(10),
  pos_inpgi          TEXT(5)
);

-- Una riga per collaboratore e periodo.
CREATE TABLE STORICO_DIP (
  id_Dipendente     LONG NOT NULL,
  ID_Periodo        LONG NOT NULL,
  Attivo            YESNO DEFAULT 0,
  Nuovo             YESNO DEFAULT 0,
  Modificato        YESNO DEFAULT 0,
  Cessato           YESNO DEFAULT 0,
  Conguaglio        YESNO DEFAULT 0,
  flDipendente      YESNO DEFAULT 0,
  flCoCoCo          YESNO DEFAULT 0,
  flTFRalFondo      YESNO DEFAULT 0,
  DataTFR           TEXT(10),
  MesiRetribuiti    LONG DEFAULT 0,
  TotaleImponibile  DOUBLE DEFAULT 0,
  TotaleContributo  DOUBLE DEFAULT 0,
  idRegioneDl104    LONG DEFAULT 0,
  flMassimaleAnnuo  YESNO DEFAULT 0,
  Sgravio190_Dal    TEXT(10),
  Sgravio190_Al     TEXT(10),
  CONSTRAINT pkStoricoDip PRIMARY KEY (id_Dipendente, ID_Periodo)
);

-- ============================================================================================
-- Compensi della Gestione Separata
-- ============================================================================================

CREATE TABLE WCOMP (
  id_Compenso    INTEGER PRIMARY KEY AUTOINCREMENT,
  id_Dipendente  LONG,
  ID_Periodo     LONG,
  Riga           LONG,
  Anno_Comp      LONG,
  Mese_Comp      LONG,
  Cod_Qualifica  LONG,
  Compenso       DOUBLE DEFAULT 0,
  Imponibile     DOUBLE DEFAULT 0,
  nMesi          LONG DEFAULT 0,
  flAssicurato   YESNO DEFAULT 0,
  Cod_ARP        LONG,
  m_Infortuni    LONG DEFAULT 0,
  Modificato     YESNO DEFAULT 0
);

-- Mesi lavorati di un compenso.
CREATE TABLE WMESIC (
  id_Compenso  LONG,
  Mese_Cop     LONG,
  Anno_Cop     LONG
);

-- Mesi assicurati (infortuni) di un compenso.
CREATE TABLE WMESII (
  id_Compenso  LONG,
  Mese_inf     LONG,
  Anno_inf     LONG
);

-- Contributi di un compenso per codice aliquota (ALASS, ALNAS, ALAGG, INFOR).
CREATE TABLE WCONTR (
  id_Compenso  LONG,
  Cod_Aliq     TEXT(5),
  CntDIP       DOUBLE DEFAULT 0,
  CntAZI       DOUBLE DEFAULT 0
);

-- Contratti di collaborazione. TipoImpiego: 'D' tempo determinato, 'I' indeterminato.
CREATE TABLE EVENTI_GS (
  Id_Periodo     LONG NOT NULL,
  Id_Evento      INTEGER PRIMARY KEY AUTOINCREMENT,
  Id_Dipendente  LONG NOT NULL,
  Data_inizio_c  TEXT(10),
  Data_fine_c    TEXT(10),
  Data_fine_a    TEXT(10),
  Cod_evento     TEXT(3),
  TipoImpiego    TEXT(1) NOT NULL
);

-- Tabella di lavoro ricostruita dai controlli pre stampa (Main.ControlliPreStampe).
CREATE TABLE CONTRATTI_GS (
  Id_Dipendente  LONG,
  Id_Evento      LONG,
  TipoImpiego    TEXT(1),
  Data_inizio    TEXT(10),
  Data_fine      TEXT(10)
);

CREATE TABLE RAPPORTI (
  Id_Dipendente  LONG,
  Data_inizio    DATETIME,
  Data_fine      DATETIME
);

-- ============================================================================================
-- Tabelle di lavoro di totali, stampe e file di denuncia
-- ============================================================================================

CREATE TABLE WRDIP (
  Nominativo     TEXT(50),
  Cod_fiscale    TEXT(16),
  Riga           LONG,
  Periodo        TEXT(7),
  vALASS_D       DOUBLE,
  vALAGG_D       DOUBLE,
  vALNAS_D       DOUBLE,
  vALASS_A       DOUBLE,
  vALAGG_A       DOUBLE,
  vALNAS_A       DOUBLE,
  Compenso       DOUBLE,
  Imponibile     DOUBLE,
  Assicurato     LONG,
  Cod_ARP        LONG,
  Cod_Qualifica  LONG,
  RigaMesi       LONG,
  nMesi          LONG,
  StringaMesi    TEXT(255),
  Titolo         TEXT(255),
  m_Infortuni    LONG,
  c_Infortuni    DOUBLE,
  ordAnnoMese    LONG,
  tRec           TEXT(1),
  idCompenso     LONG
);

CREATE TABLE WRAG (
  Descrizione  TEXT(100),
  N_coll       LONG,
  Imponibile   DOUBLE,
  Debito       DOUBLE,
  Titolo       TEXT(255),
  Cod_Aliq     TEXT(5)
);

CREATE TABLE F24 (
  Mese         LONG,
  Anno         LONG,
  Cod_Trib     TEXT(4),
  Cod_Id       TEXT(5),
  Importo      DOUBLE,
  Descrizione  TEXT(100)
);

-- ============================================================================================
-- Tabelle di riferimento della Gestione Separata
-- ============================================================================================

-- Altri regimi previdenziali del collaboratore assicurato o pensionato presso altro ente.
CREATE TABLE TabWARP (
  Cod_ARP      LONG CONSTRAINT pkTabWARP PRIMARY KEY,
  Descrizione  TEXT(100)
);
INSERT INTO TabWARP (Cod_ARP, Descrizione) VALUES (1, 'INPS - Fondo pensioni lavoratori dipendenti');
INSERT INTO TabWARP (Cod_ARP, Descrizione) VALUES (2, 'INPS - Gestione separata');
INSERT INTO TabWARP (Cod_ARP, Descrizione) VALUES (3, 'Cassa previdenziale di liberi professionisti');
INSERT INTO TabWARP (Cod_ARP, Descrizione) VALUES (4, 'Titolare di pensione');

-- Descrizione dei codici aliquota.
CREATE TABLE TabWDALI (
  Cod_Aliq    TEXT(5),
  Descr_Aliq  TEXT(100)
);
INSERT INTO TabWDALI (Cod_Aliq, Descr_Aliq) VALUES ('ALASS', 'Aliquota collaboratori assicurati o pensionati presso altro ente');
INSERT INTO TabWDALI (Cod_Aliq, Descr_Aliq) VALUES ('ALNAS', 'Aliquota collaboratori non assicurati presso altro ente');
INSERT INTO TabWDALI (Cod_Aliq, Descr_Aliq) VALUES ('ALAGG', 'Aliquota aggiuntiva collaboratori non assicurati');
INSERT INTO TabWDALI (Cod_Aliq, Descr_Aliq) VALUES ('INFOR', 'Contributo infortuni');

-- Codici aliquota dovuti secondo l'assicurazione presso altro ente: 'S' assicurato (WCOMP.flAssicurato -1),
-- 'N' non assicurato (flAssicurato 0).
CREATE TABLE TabWAssAli (
  Cod_Ass   TEXT(5),
  Cod_Aliq  TEXT(5)
);
INSERT INTO TabWAssAli (Cod_Ass, Cod_Aliq) VALUES ('S', 'ALASS');
INSERT INTO TabWAssAli (Cod_Ass, Cod_Aliq) VALUES ('N', 'ALNAS');
INSERT INTO TabWAssAli (Cod_Ass, Cod_Aliq) VALUES ('N', 'ALAGG');

-- Massimale annuo dell'imponibile.
CREATE TABLE TabWMax (
  Anno_rif  LONG,
  vMax      DOUBLE
);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2019, 102543);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2020, 103055);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2021, 103055);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2022, 105014);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2023, 113520);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2024, 119650);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2025, 120607);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2026, 120607);
INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2027, 120607);

-- Qualifiche della Gestione Separata (1 è la qualifica proposta per un nuovo compenso).
CREATE TABLE TabWQUAL (
  Cod_Qualifica  LONG CONSTRAINT pkTabWQUAL PRIMARY KEY,
  Des_Qualifica  TEXT(50)
);
INSERT INTO TabWQUAL (Cod_Qualifica, Des_Qualifica) VALUES (1, 'Collaboratore coordinato e continuativo');
INSERT INTO TabWQUAL (Cod_Qualifica, Des_Qualifica) VALUES (2, 'Collaboratore coordinato e continuativo direttore');
INSERT INTO TabWQUAL (Cod_Qualifica, Des_Qualifica) VALUES (3, 'Collaboratore etero-organizzato');

-- Valori delle aliquote in vigore dal mese Mese_Dec dell'anno Anno_Dec: percentuali dell'imponibile; INFOR in euro per mese di infortunio.
CREATE TABLE TabWVALI (
  Cod_aliq  TEXT(5),
  Anno_Dec  LONG,
  Mese_Dec  LONG,
  V_Aliq    DOUBLE
);
INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES
  ('ALASS', 2019, 1, 24), ('ALNAS', 2019, 1, 30), ('ALAGG', 2019, 1, 0.72), ('INFOR', 2019, 1, 0.5),
  ('ALASS', 2020, 1, 24), ('ALNAS', 2020, 1, 30), ('ALAGG', 2020, 1, 0.72), ('INFOR', 2020, 1, 0.5),
  ('ALASS', 2021, 1, 24), ('ALNAS', 2021, 1, 30), ('ALAGG', 2021, 1, 0.72), ('INFOR', 2021, 1, 0.5),
  ('ALASS', 2022, 1, 24), ('ALNAS', 2022, 1, 32), ('ALAGG', 2022, 1, 0.72), ('INFOR', 2022, 1, 0.5),
  ('ALASS', 2023, 1, 24), ('ALNAS', 2023, 1, 32), ('ALAGG', 2023, 1, 0.72), ('INFOR', 2023, 1, 0.5),
  ('ALASS', 2024, 1, 24), ('ALNAS', 2024, 1, 33), ('ALAGG', 2024, 1, 0.72), ('INFOR', 2024, 1, 0.5),
  ('ALASS', 2025, 1, 24), ('ALNAS', 2025, 1, 33), ('ALAGG', 2025, 1, 0.72), ('INFOR', 2025, 1, 0.5),
  ('ALASS', 2026, 1, 24), ('ALNAS', 2026, 1, 33), ('ALAGG', 2026, 1, 0.72), ('INFOR', 2026, 1, 0.5),
  ('ALASS', 2027, 1, 24), ('ALNAS', 2027, 1, 33), ('ALAGG', 2027, 1, 0.72), ('INFOR', 2027, 1, 0.5);

-- Cause di cessazione dei contratti di collaborazione. A01 è escluso dal calcolo dei contratti.
CREATE TABLE TAB_EVENTIGS (
  Cod_evento  TEXT(3),
  Des_evento  TEXT(50)
);
INSERT INTO TAB_EVENTIGS (Cod_evento, Des_evento) VALUES ('A01', 'Annullamento del contratto');
INSERT INTO TAB_EVENTIGS (Cod_evento, Des_evento) VALUES ('A02', 'Scadenza del termine');
INSERT INTO TAB_EVENTIGS (Cod_evento, Des_evento) VALUES ('A03', 'Recesso del committente');
INSERT INTO TAB_EVENTIGS (Cod_evento, Des_evento) VALUES ('A04', 'Recesso del collaboratore');
INSERT INTO TAB_EVENTIGS (Cod_evento, Des_evento) VALUES ('A05', 'Risoluzione consensuale');

CREATE TABLE TAB_CONTRIBUZIONE (
  Cod_contribuzione  LONG,
  Cod_contratto      LONG
);
INSERT INTO TAB_CONTRIBUZIONE (Cod_contribuzione, Cod_contratto) VALUES (99, 1);

-- ============================================================================================
-- Tabelle di base stampate da Utility > Tabelle di base (frmStampe tipi 9-12)
-- ============================================================================================

-- Eventi: i campi chk_* valgono 1 per un dato richiesto; Data_scadenza aaaammgg, 99991231 = in vigore.
CREATE TABLE TAB_EVENTI (
  Cod_evento            TEXT(5),
  Des_evento            TEXT(50),
  chk_data_inizio       LONG DEFAULT 0,
  chk_data_fine         LONG DEFAULT 0,
  chk_giorni_evento     LONG DEFAULT 0,
  chk_ore_evento        LONG DEFAULT 0,
  chk_ratei_13          LONG DEFAULT 0,
  chk_ratei_ind_red     LONG DEFAULT 0,
  chk_comp_fine_rapp    LONG DEFAULT 0,
  chk_ind_mancato_pre   LONG DEFAULT 0,
  chk_preavviso_dal     LONG DEFAULT 0,
  chk_preavviso_al      LONG DEFAULT 0,
  chk_retr_figurativa   LONG DEFAULT 0,
  chk_QuotaTFR          LONG DEFAULT 0,
  chk_rivalutazioneTFR  LONG DEFAULT 0,
  chk_settimane         LONG DEFAULT 0,
  Tipo_prestazione      TEXT(1) DEFAULT '',
  Tipo_pagamento        TEXT(1) DEFAULT '',
  Data_scadenza         TEXT(8) DEFAULT '99991231'
);
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_data_fine, chk_giorni_evento, chk_retr_figurativa, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('MAL', 'Malattia', 1, 1, 1, 1, '', '', '99991231');
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_data_fine, chk_giorni_evento, chk_retr_figurativa, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('MAT', 'Maternità', 1, 1, 1, 1, '', '', '99991231');
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_data_fine, chk_giorni_evento, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('INF', 'Infortunio', 1, 1, 1, '', '', '99991231');
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_data_fine, chk_ore_evento, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('CIGS', 'Cassa integrazione straordinaria', 1, 1, 1, 'C', 'D', '20201231');
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_data_fine, chk_ore_evento, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('SOLID', 'Contratto di solidarietà', 1, 1, 1, 'S', 'I', '99991231');
INSERT INTO TAB_EVENTI (Cod_evento, Des_evento, chk_data_inizio, chk_comp_fine_rapp, chk_ind_mancato_pre, chk_preavviso_dal, chk_preavviso_al, chk_QuotaTFR, chk_rivalutazioneTFR, Tipo_prestazione, Tipo_pagamento, Data_scadenza)
  VALUES ('CESS', 'Cessazione del rapporto', 1, 1, 1, 1, 1, 1, 1, '', '', '99991231');

-- Status del rapporto.
CREATE TABLE TAB_STATUS (
  Codice       TEXT(3),
  Descrizione  TEXT(100)
);
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('ORD', 'Rapporto ordinario');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('AIS', 'Ammortizzatori e integrazioni salariali');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('APT', 'Assenza per part time ciclico');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('DPT', 'Dipendente part time');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('DEG', 'Dipendente in deroga');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('SDG', 'Sgravio in deroga');
INSERT INTO TAB_STATUS (Codice, Descrizione) VALUES ('190', 'Sgravio legge 190/2014');

-- Legame tra status ed eventi ammessi.
CREATE TABLE TAB_STAT2EVEN (
  Cod_status  TEXT(3),
  Cod_evento  TEXT(5)
);
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('ORD', 'MAL');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('ORD', 'MAT');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('ORD', 'INF');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('ORD', 'CESS');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('AIS', 'CIGS');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('AIS', 'SOLID');
INSERT INTO TAB_STAT2EVEN (Cod_status, Cod_evento) VALUES ('APT', 'MAL');

-- Qualifiche dei contratti (Cod_contratto 1..5 come STORICO_AZ.Cod_Contratto). Perc_Part_Time 99 = part time;
-- FL_CT 1 = tempo determinato.
CREATE TABLE TAB_QUALIFICA (
  Cod_Qualifica       LONG CONSTRAINT pkTabQualifica PRIMARY KEY,
  Cod_Qualifica_Base  LONG,
  Des_Qualifica       TEXT(30),
  Perc_Part_Time      DOUBLE DEFAULT 0,
  Durata_Mesi         LONG DEFAULT 0,
  FL_CT               LONG DEFAULT 0,
  Cod_sgravio         LONG DEFAULT 0,
  Cod_contratto       LONG
);
INSERT INTO TAB_QUALIFICA VALUES (10, 10, 'Direttore', 0, 0, 0, 0, 1);
INSERT INTO TAB_QUALIFICA VALUES (20, 20, 'Redattore ordinario', 0, 0, 0, 0, 1);
INSERT INTO TAB_QUALIFICA VALUES (21, 20, 'Redattore ordinario part time', 99, 0, 0, 0, 1);
INSERT INTO TAB_QUALIFICA VALUES (22, 20, 'Redattore a tempo determinato', 0, 12, 1, 190, 1);
INSERT INTO TAB_QUALIFICA VALUES (30, 30, 'Praticante', 0, 18, 1, 0, 1);
INSERT INTO TAB_QUALIFICA VALUES (40, 40, 'Redattore', 0, 0, 0, 0, 5);

-- Agevolazioni contributive, collegate da TAB_QUALIFICA.Cod_sgravio.
CREATE TABLE TAB_SGRAVI (
  Codice       LONG,
  Descrizione  TEXT(100)
);
INSERT INTO TAB_SGRAVI (Codice, Descrizione) VALUES (190, 'Esonero contributivo legge 190/2014');
INSERT INTO TAB_SGRAVI (Codice, Descrizione) VALUES (208, 'Esonero contributivo legge 208/2015');
