-- Stand-in for the host program's database: the tables its core and business layers use.
CREATE TABLE SEC_USER (ID INTEGER PRIMARY KEY, NAME TEXT NOT NULL, PNR TEXT);
CREATE TABLE SEC_POLICY (USER_ID INTEGER NOT NULL, PLUGIN TEXT NOT NULL, GROUPLEVEL INTEGER NOT NULL, ALLOWWRITE INTEGER NOT NULL, PRIMARY KEY (USER_ID, PLUGIN));
CREATE TABLE PROPERTY (NAME TEXT PRIMARY KEY, VALUE TEXT);
CREATE TABLE PM_EVENT (ID INTEGER PRIMARY KEY, MODULE TEXT, NAME TEXT, OBJECT_ID INTEGER, DATA TEXT, USER_ID INTEGER, CREATED TEXT, ABORTED TEXT);
CREATE TABLE DB_PROCEDURE (NAME TEXT PRIMARY KEY, SQL TEXT NOT NULL);
CREATE TABLE TICKETTYPE (TYPE_UID TEXT PRIMARY KEY, NAME TEXT NOT NULL, APPSPACE_UID TEXT, IsDefault INTEGER NOT NULL DEFAULT 0, CreateProcedure TEXT);
CREATE TABLE TICKETTYPE_RIGHT (TYPE_UID TEXT NOT NULL, USER_ID INTEGER NOT NULL, PRIMARY KEY (TYPE_UID, USER_ID));
CREATE TABLE TICKETTYPE_COLUMN (TYPE_UID TEXT NOT NULL, SORT INTEGER NOT NULL, "Column" TEXT NOT NULL);
CREATE TABLE TICKET (ID INTEGER PRIMARY KEY, TYPE_UID TEXT NOT NULL, Status TEXT NOT NULL, AT_ID INTEGER, Editable INTEGER NOT NULL DEFAULT 1, Bearbeiter TEXT, ATV_Bearbeiter TEXT, CRUID INTEGER, CRDAT TEXT, CHUID INTEGER, CHDAT TEXT, Ticket TEXT NOT NULL);
CREATE TABLE TICKET_FILTER (TYPE_UID TEXT NOT NULL, USER_ID INTEGER NOT NULL, StatusFilter TEXT, AuftragsstatusFilter TEXT, PRIMARY KEY (TYPE_UID, USER_ID));
CREATE TABLE DOCUMENT (ID INTEGER PRIMARY KEY, TICKET_ID INTEGER, AUFTRAG_ID INTEGER, NAME TEXT NOT NULL, CONTENT TEXT);
CREATE TABLE AUFTRAG (ID INTEGER PRIMARY KEY, Auftragsnummer TEXT NOT NULL, Bereich INTEGER, StatusNum INTEGER, ParentID INTEGER, IsPos INTEGER, Kategorie INTEGER, OKategorie INTEGER,
  Kurztitel TEXT, Langtitel TEXT, Bemerkung TEXT, StatusBem TEXT, gendat TEXT, Antragnr TEXT, Standort TEXT, Dienststelle TEXT, Kostenstelle TEXT, Beginndatum TEXT, Bearbeiter TEXT,
  Auftraggeber TEXT, GenTyp INTEGER, AddRooms TEXT, Schadensfeststeller TEXT, _AssignedHID TEXT, Reservierung TEXT, Deleted INTEGER NOT NULL DEFAULT 0, DeletedBy INTEGER, CRUID INTEGER, CRDAT TEXT);
CREATE TABLE AUFTRAG_STATUS (StatusNum INTEGER PRIMARY KEY, StatusText TEXT NOT NULL, IsClosed INTEGER NOT NULL DEFAULT 0);
CREATE TABLE BEREICH (ID INTEGER PRIMARY KEY, NAME TEXT NOT NULL, AllowNewAuftrag INTEGER NOT NULL DEFAULT 1);
CREATE TABLE BEREICH_CONTEXT (CONTEXT TEXT NOT NULL, KEYNAME TEXT NOT NULL, KEYVALUE TEXT NOT NULL, BEREICH_ID INTEGER NOT NULL);
CREATE TABLE BEREICH_KEY (BEREICH_ID INTEGER NOT NULL, KEYNAME TEXT NOT NULL, COLUMNNAME TEXT NOT NULL, VALUE INTEGER NOT NULL);
CREATE TABLE BEREICH_MAPPING (TYPE_UID TEXT NOT NULL, AuftragColumn TEXT NOT NULL, TicketColumn TEXT NOT NULL);
CREATE TABLE KATEGORIE (ID INTEGER PRIMARY KEY, Kategorie TEXT NOT NULL, ParentID INTEGER);
CREATE TABLE QRR_RAUM (RKV_ID TEXT PRIMARY KEY, TUERSNR TEXT, RAUMBUCHNUMMER TEXT);
CREATE TABLE LIEGENSCHAFT (ID TEXT PRIMARY KEY, NAME TEXT NOT NULL);
CREATE TABLE OBJEKT (ID TEXT PRIMARY KEY, NAME TEXT NOT NULL);
CREATE TABLE DIENSTSTELLE (AbtNameKurz TEXT PRIMARY KEY, AbtNameLang TEXT NOT NULL);
CREATE TABLE BEARBEITER (PNR TEXT PRIMARY KEY, NAME TEXT NOT NULL);
CREATE TABLE WEBCONFIG (NAME TEXT PRIMARY KEY, VALUE TEXT);
CREATE TABLE DATA_SETTING (PLUGIN TEXT NOT NULL, KEYNAME TEXT NOT NULL, APPSPACE_UID TEXT, TYPE_UID TEXT, VALUE TEXT);
CREATE TABLE LISTENANSICHT (PLUGIN TEXT NOT NULL, VIEW TEXT NOT NULL, USER_ID INTEGER NOT NULL, COLUMNNAME TEXT NOT NULL, PROPERTY TEXT NOT NULL, VALUE REAL NOT NULL, PRIMARY KEY (PLUGIN, VIEW, USER_ID, COLUMNNAME, PROPERTY));

-- Sample data, so that every job of the plug-in has something to act on.
INSERT INTO SEC_USER (ID, NAME, PNR) VALUES (1, 'Anna Admin', '1001'), (2, 'Franz Forwarder', '1002'), (3, 'Berta Bearbeiter', '2001');
INSERT INTO SEC_POLICY (USER_ID, PLUGIN, GROUPLEVEL, ALLOWWRITE) VALUES
  (1, 'Ticketverwaltung', 100, 1), (1, 'Auftragsverwaltung', 100, 1),
  (2, 'Ticketverwaltung', 300, 1), (2, 'Auftragsverwaltung', 300, 0),
  (3, 'Ticketverwaltung', 200, 1), (3, 'Auftragsverwaltung', 200, 1);
INSERT INTO BEARBEITER (PNR, NAME) VALUES ('2001', 'Berta Bearbeiter'), ('2002', 'Hans Huber');
INSERT INTO PROPERTY (NAME, VALUE) VALUES ('RKVView.Web.TicketingUri', 'http://localhost:8080/ticketing');
INSERT INTO WEBCONFIG (NAME, VALUE) VALUES ('RKVView_URL', 'http://localhost:8080/');
INSERT INTO DATA_SETTING (PLUGIN, KEYNAME, APPSPACE_UID, TYPE_UID, VALUE) VALUES ('Ticketverwaltung', 'RKVVIEW_NEW_TICKET', NULL, NULL, 'enabled');
INSERT INTO TICKETTYPE (TYPE_UID, NAME, APPSPACE_UID, IsDefault, CreateProcedure) VALUES
  ('5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Schadensmeldung', '9c4e2b10-3f5a-4d7e-8b21-6a0f1e2d3c01', 1, NULL),
  ('5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c02', 'Reinigung', '9c4e2b10-3f5a-4d7e-8b21-6a0f1e2d3c01', 0, 'CreateAuftragReinigung');
-- Fills the order reserved for a Reinigung ticket from the ticket: its title and its description.
INSERT INTO DB_PROCEDURE (NAME, SQL) VALUES ('CreateAuftragReinigung',
  'UPDATE AUFTRAG SET Kurztitel=y.NAME || '' '' || t.ID, Bemerkung=substr(t.Ticket, instr(t.Ticket, ''<beschr>'') + 8, instr(t.Ticket, ''</beschr>'') - instr(t.Ticket, ''<beschr>'') - 8)
   FROM TICKET t JOIN TICKETTYPE y ON y.TYPE_UID=t.TYPE_UID WHERE AUFTRAG.ID=@AuftragID AND t.ID=@TicketID');
INSERT INTO TICKETTYPE_RIGHT (TYPE_UID, USER_ID) SELECT TYPE_UID, ID FROM TICKETTYPE, SEC_USER;
INSERT INTO TICKETTYPE_COLUMN (TYPE_UID, SORT, "Column") SELECT '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c02', SORT,
  '<ctl:DataGridTemplateColumn xmlns="http://schemas.microsoft.com/winfx/2006/xaml/presentation" xmlns:ctl="clr-namespace:TORTERIO.Wpf.Controls;assembly=TORTERIO.Wpf.Controls" xmlns:local="clr-namespace:GarlaRen;assembly=GarlaRen" Header="' || HEADER || '" SortMemberPath="' || PATH ||
  '"><ctl:DataGridTemplateColumn.CellTemplate><DataTemplate>' || CASE WHEN CONVERTED = 0 THEN '<TextBlock Text="{Binding ' || PATH || '}"/>' ELSE
  '<TextBlock><TextBlock.Text><Binding Path="Ticket" ConverterParameter="' || PATH || '"><Binding.Converter><local:XElementConverter/></Binding.Converter></Binding></TextBlock.Text></TextBlock>' END ||
  '</DataTemplate></ctl:DataGridTemplateColumn.CellTemplate></ctl:DataGridTemplateColumn>'
  FROM (SELECT 1 AS SORT, 'Nr.' AS HEADER, 'ID' AS PATH, 0 AS CONVERTED UNION ALL SELECT 2, 'Status', 'Status', 0 UNION ALL SELECT 3, 'Auftragsstatus', 'Status_ext', 0 UNION ALL SELECT 4, 'Beschreibung', 'beschr', 0
  UNION ALL SELECT 5, 'Liegenschaft', 'LiegID', 1 UNION ALL SELECT 6, 'Objekt', 'ObjID', 1 UNION ALL SELECT 7, 'Raum', 'raum', 1 UNION ALL SELECT 8, 'Dienststelle', 'oekurz', 1);
INSERT INTO AUFTRAG_STATUS (StatusNum, StatusText, IsClosed) VALUES (0, 'Kein Auftrag', 0), (10, 'Neu', 0), (20, 'In Bearbeitung', 0), (90, 'Abgeschlossen', 1);
INSERT INTO BEREICH (ID, NAME, AllowNewAuftrag) VALUES (1, 'Haustechnik', 1);
INSERT INTO BEREICH_CONTEXT (CONTEXT, KEYNAME, KEYVALUE, BEREICH_ID) VALUES ('CreateATV', 'TickettypeId', '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 1);
INSERT INTO BEREICH_KEY (BEREICH_ID, KEYNAME, COLUMNNAME, VALUE) VALUES (1, 'DefaultOKategorie', 'ID', 1), (1, 'DefaultUKategorie', 'ID', 2), (1, 'NewStatus', 'StatusNum', 10);
INSERT INTO BEREICH_MAPPING (TYPE_UID, AuftragColumn, TicketColumn) VALUES ('5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Kostenstelle', 'kostenstelle');
INSERT INTO KATEGORIE (ID, Kategorie, ParentID) VALUES (1, 'Haustechnik', NULL), (2, 'Sanitär', 1), (3, 'Elektro', 1);
INSERT INTO QRR_RAUM (RKV_ID, TUERSNR, RAUMBUCHNUMMER) VALUES ('R-0101', '0.01', 'RB-17'), ('R-0102', '', 'RB-18');
INSERT INTO LIEGENSCHAFT (ID, NAME) VALUES ('L1', 'Amtsgebäude Nord');
INSERT INTO OBJEKT (ID, NAME) VALUES ('O1', 'Hauptgebäude');
INSERT INTO DIENSTSTELLE (AbtNameKurz, AbtNameLang) VALUES ('FM', 'Facility Management');
INSERT INTO AUFTRAG (ID, Auftragsnummer, Bereich, StatusNum, Kurztitel, Standort, Bearbeiter, CRUID, CRDAT) VALUES
  (1, strftime('%Y', 'now') || '000001', 1, 20, 'Schadensmeldung 3', 'R-0102', '2001', 1, datetime('now', 'localtime', '-20 days')),
  (2, strftime('%Y', 'now') || '000002', NULL, NULL, NULL, 'O1', NULL, 3, datetime('now', 'localtime', '-2 days')),
  (3, strftime('%Y', 'now') || '000003', 1, 90, 'Schadensmeldung 5', 'L1', '2001', 1, datetime('now', 'localtime', '-40 days'));
INSERT INTO TICKET (ID, TYPE_UID, Status, AT_ID, Editable, Bearbeiter, ATV_Bearbeiter, CRUID, CRDAT, CHUID, CHDAT, Ticket) VALUES
  (1, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Neu', NULL, 1, NULL, '2001', 2, datetime('now', 'localtime', '-1 days'), NULL, NULL,
   '<Ticket><LiegID>L1</LiegID><ObjID>O1</ObjID><raum>R-0101</raum><oekurz>FM</oekurz><beschr>Wasserfleck an der Decke</beschr><email>meldung@example.org</email><kat>Sanitär</kat><sofortmassnahme>Kübel aufgestellt</sofortmassnahme><kostenstelle>4711</kostenstelle></Ticket>'),
  (2, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Bearbeitet', NULL, 1, '2001', '2001', 2, datetime('now', 'localtime', '-5 days'), 2, datetime('now', 'localtime', '-4 days'),
   '<Ticket><LiegID>L1</LiegID><ObjID>O1</ObjID><raum>R-0102</raum><oekurz>FM</oekurz><beschr>Licht flackert</beschr><email>hausmeister@example.org</email><kat>Elektro</kat><kostenstelle>4711</kostenstelle></Ticket>'),
  (3, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Auftrag erstellt', 1, 0, '2001;2002', '2001', 2, datetime('now', 'localtime', '-21 days'), 1, datetime('now', 'localtime', '-20 days'),
   '<Ticket><LiegID>L1</LiegID><raum>R-0102</raum><oekurz>FM</oekurz><beschr>Heizung kalt</beschr><email>sekretariat@example.org</email><kat>Haustechnik</kat></Ticket>'),
  (4, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Auftrag reserviert', 2, 0, '2001', '2001', 2, datetime('now', 'localtime', '-3 days'), 3, datetime('now', 'localtime', '-2 days'),
   '<Ticket><LiegID>L1</LiegID><ObjID>O1</ObjID><oekurz>FM</oekurz><beschr>Tür klemmt</beschr><email>empfang@example.org</email></Ticket>'),
  (5, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c01', 'Auftrag erstellt', 3, 0, '2001', '2001', 2, datetime('now', 'localtime', '-41 days'), 1, datetime('now', 'localtime', '-40 days'),
   '<Ticket><LiegID>L1</LiegID><oekurz>FM</oekurz><beschr>Fenster undicht</beschr><email>archiv@example.org</email></Ticket>'),
  (6, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c02', 'Neu', NULL, 1, NULL, NULL, 2, datetime('now', 'localtime', '-1 days'), NULL, NULL,
   '<Ticket><LiegID>L1</LiegID><ObjID>O1</ObjID><raum>R-0101</raum><oekurz>FM</oekurz><beschr>Glasflächen im Foyer reinigen</beschr><email>foyer@example.org</email></Ticket>'),
  (7, '5a1f0c2e-7d3b-4c61-9e2a-0b8d4f6a1c02', 'Urgenz', NULL, 1, '2002', NULL, 2, datetime('now', 'localtime', '-8 days'), 1, datetime('now', 'localtime', '-6 days'),
   '<Ticket><LiegID>L1</LiegID><ObjID>O1</ObjID><raum>R-0102</raum><oekurz>FM</oekurz><beschr>Teppich im Saal reinigen</beschr><email>saal@example.org</email></Ticket>');
INSERT INTO DOCUMENT (ID, TICKET_ID, NAME, CONTENT) VALUES (1, 1, 'Schadensmeldung.txt', 'Wasserfleck an der Decke von Raum 0.01, etwa 30 cm breit.');
INSERT INTO LISTENANSICHT (PLUGIN, VIEW, USER_ID, COLUMNNAME, PROPERTY, VALUE) VALUES ('Ticketverwaltung', 'Listenansicht', 0, 'Status', 'Width', 140);
