-- The tables of the Optima company database (schema CDN) that the program reads, with the
-- columns it reads and filters on.
CREATE TABLE CDN.Kontrahenci (Knt_KntId INTEGER PRIMARY KEY, Knt_Kod TEXT);
CREATE TABLE CDN.VatNag (
    VaN_VaNID INTEGER PRIMARY KEY, VaN_Typ INTEGER, VaN_Dokument TEXT,
    VaN_DataZap DATETIME, VaN_DataWys DATETIME, VaN_DataOpe DATETIME, VaN_PodID INTEGER,
    VaN_RozliczacVat7 INTEGER DEFAULT 0, VaN_RazemBrutto REAL DEFAULT 0, VaN_RazemNetto REAL DEFAULT 0,
    VaN_KntNazwa1 TEXT DEFAULT '', VaN_KntNazwa2 TEXT DEFAULT '', VaN_KntNazwa3 TEXT DEFAULT '',
    VaN_KntUlica TEXT DEFAULT '', VaN_KntNrDomu TEXT DEFAULT '', VaN_KntNrLokalu TEXT DEFAULT '',
    VaN_KntMiasto TEXT DEFAULT '', VaN_KntKodPocztowy TEXT DEFAULT '', VaN_KntNipE TEXT DEFAULT '',
    VaN_KntKraj TEXT DEFAULT 'PL', VaN_Korekta INTEGER DEFAULT 0, VaN_Fiskalna INTEGER DEFAULT 0,
    VaN_Export INTEGER DEFAULT 0, VaN_MalyPod INTEGER DEFAULT 0);
CREATE TABLE CDN.VatTab (VaT_VaTID INTEGER PRIMARY KEY, VaT_VaNID INTEGER, VaT_Stawka REAL, VaT_Netto REAL, VaT_VAT REAL);
