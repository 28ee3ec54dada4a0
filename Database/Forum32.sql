-- Forum32: the tables, columns, required rows and scalar functions that the parts use.
-- Run it in an empty catalog named Forum32; GO separates the batches. The SQL Server
-- stand-in (stubs/SqlServer) runs it when started with this file as its third argument.

CREATE TABLE Allarmi (
    ID_Allarme int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    R_IDUtente bigint NULL,
    IsAttivato bit NULL DEFAULT 1,
    StartTime datetime NULL,
    EndTime datetime NULL,
    AllDay bit NULL,
    Oggetto nvarchar(255) NULL,
    Descrizione ntext NULL,
    Location nvarchar(255) NULL,
    Etichetta int NULL,
    Stato int NULL,
    EventType int NULL,
    RecurrenceInfo ntext NULL,
    ReminderInfo ntext NULL,
    TimeSpan nvarchar(50) NULL,
    ReminderIsSet bit NULL,
    SendMail bit NULL,
    IsInviato bit NULL DEFAULT 0
)

CREATE TABLE Anagrafica (
    ID_Ana bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Cognome nvarchar(255) NOT NULL,
    Nome nvarchar(255) NULL,
    IsFisicaGiuridica bit NOT NULL DEFAULT 1,
    Sesso nvarchar(1) NULL,
    DataNascita smalldatetime NULL,
    LuogoNascita nvarchar(255) NULL,
    ProvNascita nvarchar(255) NULL,
    CodiceFiscale nvarchar(255) NULL,
    PartitaIva nvarchar(255) NULL,
    RegistroImprese nvarchar(255) NULL,
    NumIscrRegImprese nvarchar(255) NULL,
    AnnoRegImprese nvarchar(255) NULL,
    IndirizzoRes nvarchar(255) NULL,
    NumCivicoRes nvarchar(255) NULL,
    CapRes nvarchar(255) NULL,
    CittaRes nvarchar(255) NULL,
    ProvRes nvarchar(255) NULL,
    NumeroFax nvarchar(255) NULL,
    NumeroTel nvarchar(255) NULL,
    NumeroTel_2 nvarchar(255) NULL,
    NumeroTel_3 nvarchar(255) NULL,
    NumeroTel_4 nvarchar(255) NULL,
    Note ntext NULL,
    Nazionalita nvarchar(255) NULL,
    Stato nvarchar(255) NULL,
    Email nvarchar(255) NULL,
    Titolo nvarchar(255) NULL,
    Professione nvarchar(255) NULL,
    StatoCivile int NULL,
    TipoSocieta int NULL,
    IsSostitutoImposta bit NULL DEFAULT 0,
    DataUpdate datetime NULL,
    EntryIdOutlook nvarchar(255) NULL,
    OutlookUpdate datetime NULL
)

CREATE TABLE Azioni (
    ID_Azione bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdPra bigint NULL
)

CREATE TABLE CategorieDocumenti (
    CATEGORIADOC nvarchar(50) NOT NULL PRIMARY KEY
)

CREATE TABLE ConfigAllarmi (
    HostSMTP nvarchar(255) NULL,
    SMTPPassword nvarchar(255) NULL,
    SMTPPort int NULL,
    MailAddress nvarchar(255) NULL,
    isSSL bit NULL
)

CREATE TABLE ConfigGenerale (
    StrutturaCartelle nvarchar(50) NOT NULL,
    Indirizzo nvarchar(255) NULL,
    Citta nvarchar(255) NULL,
    Prov nvarchar(255) NULL,
    CAP nvarchar(255) NULL,
    Telefono nvarchar(255) NULL,
    Fax nvarchar(255) NULL
)

CREATE TABLE Documenti (
    Id bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codice_Pra bigint NULL,
    Titolo nvarchar(255) NOT NULL,
    Posizione nvarchar(255) NOT NULL,
    DataCreazione nvarchar(12) NULL,
    LabelCDROM nvarchar(20) NULL,
    IsMasterizzato bit NOT NULL DEFAULT 0,
    IsCartella bit NULL DEFAULT 0,
    ID_Fattura bigint NULL DEFAULT 0,
    Categoria nvarchar(50) NULL,
    EntryIdOutlook nvarchar(255) NULL,
    Pub_TeamPortal smallint NULL DEFAULT 0,
    IsBloccato bit NULL DEFAULT 0,
    Id_Ute_RespDoc bigint NULL DEFAULT 0,
    IsCartellaFascicolo bit NULL
)

CREATE TABLE Fatture (
    ID_Fattura bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ID_Pratica bigint NULL
)

CREATE TABLE OpzioniXReport (
    ID_Opzioni bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NomeDataMember nvarchar(255) NOT NULL,
    NomeVista nvarchar(128) NOT NULL,
    R_ID_Report bigint NOT NULL,
    Filtro nvarchar(max) NULL,
    Descrizione nvarchar(255) NULL
)

CREATE TABLE Pratica (
    ID_Pra bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Posizione nvarchar(255) NULL,
    Oggetto nvarchar(255) NULL,
    ID_Cliente bigint NULL,
    ID_Controparte bigint NULL,
    ControCognome nvarchar(255) NULL,
    ControNome nvarchar(255) NULL,
    ID_Contab bigint NULL,
    ID_referente bigint NULL,
    ExportToWeb bit NULL DEFAULT 0,
    NumeroRegGenerale nvarchar(255) NULL,
    UfficioGiudiziario nvarchar(255) NULL,
    DataInizio datetime NOT NULL DEFAULT (GETDATE()),
    DataChiusura datetime NULL,
    Data_ProxUdienza datetime NULL,
    Stato nvarchar(255) NULL,
    Note ntext NULL
)

CREATE TABLE R_AnagraficheProprietari_TP (
    R_Id_ana bigint NOT NULL,
    R_Id_Prop bigint NOT NULL,
    StatoTP smallint NULL DEFAULT 0,
    DescrStato nvarchar(50) NULL
)

CREATE TABLE R_UtentiProprietari_TP (
    R_Id_Ute bigint NOT NULL,
    R_Id_Prop bigint NOT NULL,
    StatoTP smallint NULL DEFAULT 0,
    DescrStato nvarchar(50) NULL
)

CREATE TABLE R_PraQualifiche (
    idpra bigint NOT NULL,
    IdAna bigint NOT NULL,
    IdQual bigint NULL
)

CREATE TABLE R_ProprietariDocumenti (
    R_idDoc bigint NOT NULL,
    R_IdOwner bigint NOT NULL,
    IsUtente bit NOT NULL
)

CREATE TABLE RecapitiUlteriori (
    R_IdAnagrafica bigint NOT NULL PRIMARY KEY,
    IndirizzoUlt0 nvarchar(255) NULL,
    NCiv0 nvarchar(255) NULL,
    CapUlt0 nvarchar(255) NULL,
    CittaUlt0 nvarchar(255) NULL,
    ProvUlt0 nvarchar(255) NULL,
    Faxult0 nvarchar(255) NULL,
    TelUlt0 nvarchar(255) NULL,
    IndirizzoUlt1 nvarchar(255) NULL,
    NCiv1 nvarchar(255) NULL,
    CapUlt1 nvarchar(255) NULL,
    CittaUlt1 nvarchar(255) NULL,
    ProvUlt1 nvarchar(255) NULL,
    Faxult1 nvarchar(255) NULL,
    TelUlt1 nvarchar(255) NULL,
    IndirizzoUlt2 nvarchar(255) NULL,
    NCiv2 nvarchar(255) NULL,
    CapUlt2 nvarchar(255) NULL,
    CittaUlt2 nvarchar(255) NULL,
    ProvUlt2 nvarchar(255) NULL,
    Faxult2 nvarchar(255) NULL,
    TelUlt2 nvarchar(255) NULL
)

CREATE TABLE Scadenze (
    Codice_Sca bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Codice_Pra bigint NULL,
    idresponsabile bigint NULL,
    Scadenza nvarchar(255) NULL,
    IsUdienza bit NULL DEFAULT 0,
    Data_Start datetime NULL,
    Data_End datetime NULL,
    Data_Rinvio datetime NULL
)

CREATE TABLE TabQualifiche (
    ID bigint NOT NULL PRIMARY KEY,
    Qualifica nvarchar(255) NULL
)

CREATE TABLE Utenti (
    ID_Utente bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NomeUtente nvarchar(255) NOT NULL,
    NomeEsteso nvarchar(255) NULL,
    Password nvarchar(255) NULL,
    EmailUte nvarchar(255) NULL,
    CF nvarchar(255) NULL,
    PIva nvarchar(255) NOT NULL DEFAULT '',
    IsSTUDIO bit NOT NULL DEFAULT 0,
    Pub_TeamPortal smallint NULL DEFAULT 0,
    ForoIscrizione nvarchar(255) NULL,
    DomicilioRA nvarchar(255) NULL,
    CognomeTP nvarchar(255) NULL,
    NomeTP nvarchar(255) NULL,
    SessoTP nvarchar(255) NULL,
    bp031_tipoanagrafica nvarchar(50) NOT NULL DEFAULT ''
)
GO

-- Rows the code expects: the placeholders Anagrafica 1 and Pratica 1 (a case with
-- ID_Controparte 1 names its counterpart in ControCognome/ControNome), the SUPERVISORE user
-- with ID 2, and the single rows of ConfigGenerale and ConfigAllarmi.
SET IDENTITY_INSERT Anagrafica ON
INSERT INTO Anagrafica (ID_Ana, Cognome, Nome, IsFisicaGiuridica) VALUES (1, '', NULL, 1)
SET IDENTITY_INSERT Anagrafica OFF

SET IDENTITY_INSERT Pratica ON
INSERT INTO Pratica (ID_Pra, Posizione, Oggetto, ID_Cliente, ID_Controparte, ControCognome, DataInizio)
    VALUES (1, '', '', 1, 1, '', CONVERT(DATETIME, '1900-01-01 00:00:00', 120))
SET IDENTITY_INSERT Pratica OFF

SET IDENTITY_INSERT Utenti ON
INSERT INTO Utenti (ID_Utente, NomeUtente, NomeEsteso, Password, PIva) VALUES (2, 'SUPERVISORE', 'Supervisore', 'supervisore', '')
SET IDENTITY_INSERT Utenti OFF

INSERT INTO ConfigGenerale (StrutturaCartelle, Indirizzo, Citta, Prov, CAP, Telefono, Fax) VALUES ('CLI_CO_POS', '', '', '', '', '', '')

INSERT INTO ConfigAllarmi (HostSMTP, SMTPPassword, SMTPPort, MailAddress, isSSL) VALUES ('', '', 25, '', 'False')
GO

-- dbo.IIf(a, b, ifEqual, ifNotEqual) and dbo.IIfNul(x, ifNull, ifNotNull), called by the
-- case lookup of 003, 004 and 006.
CREATE FUNCTION dbo.IIf (@Value1 sql_variant, @Value2 sql_variant, @IfEqual sql_variant, @IfNotEqual sql_variant)
RETURNS sql_variant
AS
BEGIN
    RETURN CASE WHEN @Value1 = @Value2 THEN @IfEqual ELSE @IfNotEqual END
END
GO

CREATE FUNCTION dbo.IIfNul (@Value sql_variant, @IfNull sql_variant, @IfNotNull sql_variant)
RETURNS sql_variant
AS
BEGIN
    RETURN CASE WHEN @Value IS NULL THEN @IfNull ELSE @IfNotNull END
END
GO
