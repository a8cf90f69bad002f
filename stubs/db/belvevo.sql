-- Stand-in for the dealer's Access database Belvevo.mdb (kept by the dealer system): the tables and
-- columns BradeNor reads and writes, and a sample dealer. Run with sqlite3 (stubs/setup.sh does);
-- the program reaches it through the ODBC driver stand-in in stubs/odbc. Access types as SQLite
-- sees them: Yes/No BIT, Date/Time DATETIME, numbers INTEGER, text TEXT COLLATE NOCASE.

CREATE TABLE Lisens (Knr INTEGER, Navn TEXT COLLATE NOCASE, Brukere INTEGER, Major INTEGER, Minor INTEGER, Rev INTEGER);

CREATE TABLE WebAdConfig (Gjelder TEXT COLLATE NOCASE, Navn TEXT COLLATE NOCASE, Verdi TEXT COLLATE NOCASE);

CREATE TABLE CarWEBAvd (Nr INTEGER PRIMARY KEY, ONShowAdPeriodically BIT, ONReportToFinn BIT,
  FinnPartnerID TEXT COLLATE NOCASE, AutodbPartnerID TEXT COLLATE NOCASE, ZettPartnerID TEXT COLLATE NOCASE);

CREATE TABLE Kunde (ID INTEGER PRIMARY KEY, Navn TEXT COLLATE NOCASE, TelefonPrivat TEXT COLLATE NOCASE,
  MobilPrivat TEXT COLLATE NOCASE, Epost TEXT COLLATE NOCASE);

CREATE TABLE Selger (ID INTEGER PRIMARY KEY, Kontakt INTEGER, Brukernavn TEXT COLLATE NOCASE);

CREATE TABLE BilBrukt (ID INTEGER PRIMARY KEY, Nr INTEGER, Regnr TEXT COLLATE NOCASE,
  Kjoretoy TEXT COLLATE NOCASE, Karosseri TEXT COLLATE NOCASE, Merke TEXT COLLATE NOCASE,
  Modell TEXT COLLATE NOCASE, Variant TEXT COLLATE NOCASE, Motor TEXT COLLATE NOCASE, Effekt INTEGER,
  Drivstoff TEXT COLLATE NOCASE, Girtype TEXT COLLATE NOCASE, Drivhjul TEXT COLLATE NOCASE,
  Farge TEXT COLLATE NOCASE, FargeNavn TEXT COLLATE NOCASE, Interior TEXT COLLATE NOCASE,
  InteriorFarge TEXT COLLATE NOCASE, Antseter INTEGER, Antdorer INTEGER, AntEiere INTEGER, Vekt INTEGER,
  Aarsmodell INTEGER, ForsteReg DATETIME, Kmstand INTEGER, Utsalg INTEGER, Omregavgift INTEGER,
  InklAarsavg BIT, InklOmreg BIT, FritattOmreg BIT, Tekst TEXT COLLATE NOCASE,
  GarantiMnd INTEGER, GarantiKm INTEGER, GarantiTekst TEXT COLLATE NOCASE,
  Lengde INTEGER DEFAULT 0, Bredde INTEGER DEFAULT 0, Dybde INTEGER DEFAULT 0, Soveplasser INTEGER DEFAULT 0,
  Materiale TEXT COLLATE NOCASE DEFAULT '', Motormerke TEXT COLLATE NOCASE DEFAULT '', Motortype TEXT COLLATE NOCASE DEFAULT '',
  AnsvSelger INTEGER DEFAULT 0, Solgt BIT DEFAULT 0);

CREATE TABLE Bilder (ID INTEGER PRIMARY KEY AUTOINCREMENT, BruktbilID INTEGER, Nr INTEGER, Filnavn TEXT COLLATE NOCASE);

CREATE TABLE BruktUtstyr (ID INTEGER PRIMARY KEY, Navn TEXT COLLATE NOCASE);

CREATE TABLE Bruktbil_Utstyr (BruktbilID INTEGER, UtstyrID INTEGER);

CREATE TABLE WebAd (WebAdID INTEGER PRIMARY KEY AUTOINCREMENT, BilID INTEGER, AvdID INTEGER,
  AnnonseHvor TEXT COLLATE NOCASE, Valgt BIT DEFAULT 0, TilProsess BIT DEFAULT 0, BilderEndret BIT DEFAULT 0,
  OrdreNummer TEXT COLLATE NOCASE, PublisertDato DATETIME, AnnonseOppdatertDato DATETIME,
  AnnonseFeiletDato DATETIME, BilderOppdatertDato DATETIME, BilderFeiletDato DATETIME, StoppetDato DATETIME,
  Url TEXT COLLATE NOCASE);

-- As Utility_DATABASE_UPDATE creates them (1.5.5) through the driver stand-in.
CREATE TABLE WebAdEvents(ID INTEGER PRIMARY KEY AUTOINCREMENT,TYPE TEXT COLLATE NOCASE,SYSTEM TEXT COLLATE NOCASE,CONNECTED_WEBADID INTEGER,TS DATETIME,INFO TEXT COLLATE NOCASE);
CREATE TABLE WebAdStatus (ID INTEGER PRIMARY KEY AUTOINCREMENT,SYSTEM TEXT COLLATE NOCASE,PARTNERID TEXT COLLATE NOCASE,WEBADID NUMBER,ORDERNO TEXT COLLATE NOCASE,TS DATETIME,NO_OF_VIEWINGS NUMBER,NO_OF_EMAILS NUMBER,NO_OF_GENERAL_EMAILS NUMBER);

-- The sample dealer -------------------------------------------------------------------------------

INSERT INTO Lisens VALUES (4711, 'Bil-Ås AS', 5, 3, 2, 15);

INSERT INTO WebAdConfig VALUES
  ('SYSTEM', 'DB_SCHEMA_VERSION', '1.5.9'),
  ('COMMON', 'SLEEP_MAIN_RUN', '1'),
  ('COMMON', 'SLEEP_WAIT_RESULT', '1'),
  ('COMMON', 'UPDATE_ADS_DAILY_TIME', '0300'),
  ('COMMON', 'CURRENT_TWS_VERSION', '1.6.9'),
  ('COMMON', 'DISPLAY_REGNO', 'True'),
  ('COMMON', 'USE_CONNECTED_SELLER', 'True'),
  ('COMMON', 'USE_USER_REFERENCE', 'True'),
  ('DEFAULT', 'STREETADDRESS', 'Storgata 1'),
  ('DEFAULT', 'ZIPCODE', '0155'),
  ('DEFAULT', 'POSTLOCATION', 'Oslo'),
  ('DEFAULT', 'COUNTRYCODE', 'NO'),
  ('DEFAULT', 'FAX', '22000001'),
  ('DEFAULT', 'URL', 'http://www.bil-aas.example'),
  ('DEFAULT', 'CONTACT_NAME', 'Bil-Ås salg'),
  ('DEFAULT', 'CONTACT_PHONE', '22000000'),
  ('DEFAULT', 'CONTACT_MOBILE', '90000000'),
  ('DEFAULT', 'CONTACT_EMAIL', 'salg@bil-aas.example'),
  ('FINNPARTNER1', 'URL', 'http://www.bil-aas.example/finn'),
  ('FINN', 'RUN_ADS', 'True'),
  ('FINN', 'PARTNERID', 'FINNPARTNER1'),
  ('FINN', 'PRODUKSJON', 'False'),
  ('FINN', 'AD_ACTIVE_MONTHS', '12'),
  ('FINN', 'FTP_URL_PROD', 'ftp://import.finn.no/'),
  ('FINN', 'FTP_URL_TEST', 'ftp://127.0.0.1:2122/'),
  ('AUTODB', 'RUN_ADS', 'True'),
  ('AUTODB', 'PARTNERID', 'AUTODBPARTNER1'),
  ('AUTODB', 'PRODUKSJON', 'False'),
  ('AUTODB', 'AD_ACTIVE_MONTHS', '12'),
  ('AUTODB', 'FTP_URL_PROD', 'ftp://import.autodb.no/'),
  ('AUTODB', 'FTP_URL_TEST', 'ftp://127.0.0.1:2121/'),
  ('ZETT', 'RUN_ADS', 'True'),
  ('ZETT', 'PARTNERID', 'ZETTPARTNER1'),
  ('ZETT', 'PRODUKSJON', 'False'),
  ('ZETT', 'AD_ACTIVE_MONTHS', '12'),
  ('ZETT', 'FTP_URL_PROD', 'ftp://import.zett.no/'),
  ('ZETT', 'FTP_URL_TEST', 'ftp://127.0.0.1:2123/');

-- Departments without partner ids, so no marketplace uses departments until a test sets them.
INSERT INTO CarWEBAvd VALUES (1, 1, 1, NULL, NULL, NULL), (2, 1, 1, NULL, NULL, NULL);

INSERT INTO Kunde VALUES
  (101, 'Ola Nordmann', '22000010', '91000010', 'ola@bil-aas.example'),
  (102, 'Kari Ås', '22000020', '92000020', 'kari@bil-aas.example');

INSERT INTO Selger VALUES (1, 101, 'ola'), (2, 102, 'kari');

INSERT INTO BilBrukt (ID, Nr, Regnr, Kjoretoy, Karosseri, Merke, Modell, Variant, Motor, Effekt, Drivstoff,
  Girtype, Drivhjul, Farge, FargeNavn, Interior, InteriorFarge, Antseter, Antdorer, AntEiere, Vekt,
  Aarsmodell, ForsteReg, Kmstand, Utsalg, Omregavgift, InklAarsavg, InklOmreg, FritattOmreg, Tekst,
  GarantiMnd, GarantiKm, GarantiTekst, Lengde, Bredde, Dybde, Soveplasser, Materiale, Motormerke,
  Motortype, AnsvSelger, Solgt) VALUES
  (1, 1001, 'AB12345', 'Personbil', 'Stasjonsvogn', 'Skoda', 'Octavia', 'Elegance', '2.0', 150, 'Diesel',
   'Manuell', 'Forhjulsdrift', 'Rød', 'Corrida rød', 'Stoff', 'Svart', 5, 5, 1, 1400,
   2019, '2019-03-15', 45000, 229000, 4500, 1, 1, 0, 'Pen og velholdt Octavia stasjonsvogn.' || char(13,10) || 'Service fulgt & nye dekk.',
   12, 20000, 'Bruktbilgaranti', 0, 0, 0, 0, '', '', '', 1, 0),
  (2, 1002, 'CD23456', 'Personbil', 'Kombi 5-dørs', 'Volkswagen', 'Golf', 'Highline', '1.4', 125, 'Bensin',
   'Automat', 'Forhjulsdrift', 'Blå', 'Atlantic blå', 'Skinn', 'Grå', 5, 5, 2, 1250,
   2017, '2017-06-01', 78000, 159000, 3800, 1, 0, 0, 'Golf med automatgir og skinnseter.',
   NULL, NULL, NULL, 0, 0, 0, 0, '', '', '', 2, 0),
  (3, 1003, 'EF34567', 'Personbil', 'SUV', 'Toyota', 'RAV4', 'Active', '2.5', 218, 'Hybrid',
   'Automat', '4WD', 'Sølv', 'Sølv metallic', 'Stoff', 'Svart', 5, 5, 1, 1650,
   2020, '2020-09-10', 32000, 389000, 5200, 1, 1, 0, 'RAV4 hybrid med firehjulsdrift.',
   24, 50000, 'Toyota garanti', 0, 0, 0, 0, '', '', '', 0, 0),
  (4, 1004, 'GH45678', 'Personbil', 'Stasjonsvogn', 'Volvo', 'V70', 'Summum', '2.4', 185, 'Diesel',
   'Manuell', 'Forhjulsdrift', 'Svart', 'Svart metallic', 'Skinn', 'Beige', 5, 5, 3, 1600,
   2012, '2012-04-20', 210000, 89000, 2500, 0, 0, 0, 'Solgt.',
   NULL, NULL, NULL, 0, 0, 0, 0, '', '', '', 1, 1),
  (5, 1005, 'MC1234', 'Motorsykkel', 'Sport', 'Yamaha', 'MT-07', 'ABS', '689', 75, 'Bensin',
   'Manuell', 'Bakhjulsdrift', 'Blå', 'Icon blue', '', '', 2, 0, 1, 184,
   2021, '2021-05-02', 8000, 79000, 0, 1, 1, 0, 'Yamaha MT-07 med ABS.',
   NULL, NULL, NULL, 0, 0, 0, 0, '', '', '', 2, 0),
  (6, 1006, 'YB1006', 'Båt', 'Daycruiser', 'Askeladden', 'C65 Cruiser', 'Sport', '', 115, 'Bensin',
   '', '', 'Hvit', 'Hvit', '', '', 7, 0, 1, 1100,
   2018, '2018-05-01', 0, 349000, 0, 0, 0, 0, 'Askeladden daycruiser med Yamaha 115 hk.',
   NULL, NULL, NULL, 650, 240, 45, 2, 'Plast', 'Yamaha', 'Utenbords', 1, 0),
  (7, 1007, 'CV5678', 'Campingvogn', 'Campingvogn', 'Hobby', '560 KMFe', 'De Luxe', '', 0, '',
   '', '', 'Hvit', 'Hvit', '', '', 4, 1, 2, 1500,
   2015, '2015-04-01', 0, 189000, 0, 0, 0, 0, 'Campingvogn med fortelt.',
   NULL, NULL, NULL, 0, 0, 0, 4, '', '', '', 2, 0);

INSERT INTO BruktUtstyr VALUES (1, 'Klimaanlegg'), (2, 'Cruisekontroll'), (3, 'Navigasjonssystem'),
  (4, 'Hengerfeste'), (5, 'Skinnseter'), (6, 'ABS');

INSERT INTO Bruktbil_Utstyr VALUES (1, 1), (1, 2), (1, 4), (2, 1), (2, 5), (3, 1), (3, 3), (4, 4),
  (5, 6), (6, 3), (7, 4);

INSERT INTO Bilder (BruktbilID, Nr, Filnavn) VALUES
  (1, 1, 'B1001_1.jpg'), (1, 2, 'B1001_2.jpg'), (2, 1, 'B1002_1.jpg'), (2, 2, 'B1002_2.jpg'),
  (3, 1, 'B1003_1.jpg'), (4, 1, 'B1004_1.jpg'), (5, 1, 'B1005_1.jpg'), (5, 2, 'B1005_2.jpg'),
  (6, 1, 'B1006_1.jpg'), (6, 2, 'B1006_2.jpg'), (7, 1, 'B1007_1.jpg');

-- Per marketplace: new ads (selected, not published, pictures changed), an update (selected,
-- published), a stop (not selected, published) and a sold vehicle (selected, published, Solgt).
INSERT INTO WebAd (WebAdID, BilID, AvdID, AnnonseHvor, Valgt, TilProsess, BilderEndret, OrdreNummer,
  PublisertDato, AnnonseOppdatertDato) VALUES
  (1, 1, 1, 'FINN', 1, 1, 1, NULL, NULL, NULL),
  (2, 5, 2, 'FINN', 1, 1, 1, NULL, NULL, NULL),
  (3, 6, 2, 'FINN', 1, 1, 1, NULL, NULL, NULL),
  (4, 7, 2, 'FINN', 1, 1, 1, NULL, NULL, NULL),
  (5, 2, 1, 'FINN', 1, 1, 0, '000005', '2026-11-02 10:00', '2026-11-02 10:00'),
  (6, 3, 1, 'FINN', 0, 1, 0, '000006', '2026-11-02 10:00', '2026-11-02 10:00'),
  (7, 4, 1, 'FINN', 1, 1, 0, '000007', '2026-11-02 10:00', '2026-11-02 10:00'),
  (8, 1, 1, 'AUTODB', 1, 1, 1, NULL, NULL, NULL),
  (9, 7, 2, 'AUTODB', 1, 1, 1, NULL, NULL, NULL),
  (10, 2, 1, 'AUTODB', 1, 1, 0, '000010', '2026-11-02 10:00', '2026-11-02 10:00'),
  (11, 3, 1, 'AUTODB', 0, 1, 0, '000011', '2026-11-02 10:00', '2026-11-02 10:00'),
  (12, 4, 1, 'AUTODB', 1, 1, 0, '000012', '2026-11-02 10:00', '2026-11-02 10:00'),
  (13, 1, 1, 'ZETT', 1, 1, 1, NULL, NULL, NULL),
  (14, 5, 2, 'ZETT', 1, 1, 1, NULL, NULL, NULL),
  (15, 6, 2, 'ZETT', 1, 1, 1, NULL, NULL, NULL),
  (16, 7, 2, 'ZETT', 1, 1, 1, NULL, NULL, NULL),
  (17, 2, 1, 'ZETT', 1, 1, 0, '000017', '2026-11-02 10:00', '2026-11-02 10:00'),
  (18, 3, 1, 'ZETT', 0, 1, 0, '000018', '2026-11-02 10:00', '2026-11-02 10:00'),
  (19, 4, 1, 'ZETT', 1, 1, 0, '000019', '2026-11-02 10:00', '2026-11-02 10:00');

INSERT INTO WebAdEvents (SYSTEM, TYPE) VALUES ('SERVICE', 'ServiceLastRun'), ('FINN', 'LastStatusUpdate');
