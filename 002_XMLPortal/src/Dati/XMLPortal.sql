-- XML Portal's own database (Dati\XMLPortal.mdb), opened through stubs/Jet as a SQLite file.
CREATE TABLE Settings (http TEXT NOT NULL, PathExport TEXT NOT NULL, L5008 BIT NOT NULL, L5009 BIT NOT NULL, L5011 BIT NOT NULL, L5012 BIT NOT NULL, L5014 BIT NOT NULL);
INSERT INTO Settings VALUES ('http://127.0.0.1/www', 'Export2tp.exe', 0, 0, 0, 0, 0);
CREATE TABLE XML_Tracciato (Nodo TEXT, NUMEROCAMPO INTEGER, TAGXML TEXT, CAMPO_DB TEXT, TIPO_DATO TEXT, LUNGHEZZA INTEGER);
CREATE TABLE XML_Tracciato_A4Aziende (Nodo TEXT, NUMEROCAMPO INTEGER, TAGXML TEXT, CAMPO_DB TEXT, TIPO_DATO TEXT, LUNGHEZZA INTEGER);
CREATE TABLE XML_Tracciato_A4Aziende_Utenti (Nodo TEXT, NUMEROCAMPO INTEGER, TAGXML TEXT, CAMPO_DB TEXT, TIPO_DATO TEXT, LUNGHEZZA INTEGER);
CREATE TABLE XML_Tracciato_SD (Nodo TEXT, NUMEROCAMPO INTEGER, TAGXML TEXT, CAMPO_DB TEXT, TIPO_DATO TEXT, LUNGHEZZA INTEGER);
-- Field mappings: which column fills which element under each node (see frmMain's node lists).
INSERT INTO XML_Tracciato VALUES
 ('ROOT1', 1, 'codice', 'ID_Utente', '', 0), ('ROOT1', 2, 'ragione_sociale', 'NomeEsteso', 'VARCHAR', 80),
 ('ROOT1', 3, 'codice_fiscale', 'CF', 'VARCHAR', 16), ('ROOT1', 4, 'partita_iva', 'PIva', 'VARCHAR', 11),
 ('sede', 1, 'indirizzo', 'Indirizzo', 'VARCHAR', 60), ('sede', 2, 'citta', 'Citta', 'VARCHAR', 40),
 ('sede', 3, 'provincia', 'Prov', 'VARCHAR', 2), ('sede', 4, 'cap', 'CAP', 'VARCHAR', 5),
 ('sede', 5, 'telefono', 'Telefono', 'VARCHAR', 20), ('sede', 6, 'fax', 'Fax', 'VARCHAR', 20),
 ('ROOT2', 1, 'email', 'EmailUte', 'VARCHAR', 80),
 ('ROOT3', 1, 'cognome', 'CognomeTP', 'VARCHAR', 40), ('ROOT3', 2, 'nome', 'NomeTP', 'VARCHAR', 40),
 ('ROOT3', 3, 'sesso', 'SessoTP', 'VARCHAR', 1),
 ('studio', 1, 'utente', 'NomeUtente', 'VARCHAR', 40), ('studio', 2, 'foro', 'ForoIscrizione', 'VARCHAR', 60),
 ('studio', 3, 'domicilio', 'DomicilioRA', 'VARCHAR', 60);
INSERT INTO XML_Tracciato_A4Aziende VALUES
 ('ROOT1', 1, 'codice', 'ID_Ana', '', 0), ('ROOT1', 2, 'tipo_anagrafica', 'bp031_tipoanagrafica', '', 0),
 ('ROOT1', 4, 'cognome', 'Cognome', 'VARCHAR', 80),
 ('ROOT1', 5, 'nome', 'Nome', 'VARCHAR', 40), ('ROOT1', 6, 'codice_fiscale', 'CodiceFiscale', 'VARCHAR', 16),
 ('ROOT1', 7, 'partita_iva', 'PartitaIva', 'VARCHAR', 11), ('ROOT1', 8, 'sesso', 'Sesso', 'VARCHAR', 1),
 ('ROOT2', 1, 'email', 'Email', 'VARCHAR', 80),
 ('nascita', 1, 'data', 'DataNascita', 'DATA', 0), ('nascita', 2, 'luogo', 'LuogoNascita', 'VARCHAR', 40),
 ('residenza', 1, 'indirizzo', 'IndirizzoRes', 'VARCHAR', 60), ('residenza', 2, 'citta', 'CittaRes', 'VARCHAR', 40),
 ('residenza', 3, 'provincia', 'ProvRes', 'VARCHAR', 2), ('residenza', 4, 'cap', 'CapRes', 'VARCHAR', 5);
INSERT INTO XML_Tracciato_A4Aziende_Utenti VALUES
 ('ROOT1', 1, 'codice', 'ID_Utente', '', 0), ('ROOT1', 2, 'tipo_anagrafica', 'bp031_tipoanagrafica', '', 0),
 ('ROOT1', 3, 'cognome', 'NomeEsteso', 'VARCHAR', 80), ('ROOT1', 4, 'codice_fiscale', 'CF', 'VARCHAR', 16),
 ('ROOT1', 5, 'partita_iva', 'PIva', 'VARCHAR', 11), ('ROOT2', 1, 'email', 'EmailUte', 'VARCHAR', 80),
 ('sede', 1, 'indirizzo', 'Indirizzo', 'VARCHAR', 60), ('sede', 2, 'citta', 'Citta', 'VARCHAR', 40),
 ('sede', 3, 'provincia', 'Prov', 'VARCHAR', 2), ('sede', 4, 'cap', 'CAP', 'VARCHAR', 5);
