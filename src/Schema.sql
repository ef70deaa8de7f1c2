CREATE TABLE Tabelle_Mehrwertsteuersatz (
    MWST_ID INT NOT NULL PRIMARY KEY,
    MWST DECIMAL(5, 2) NOT NULL
);

CREATE TABLE Tabelle_Button_Name (
    Button_ID INT NOT NULL PRIMARY KEY,
    Button_Name NVARCHAR(50) NOT NULL
);

CREATE TABLE Tabelle_Artikelliste (
    Artikelbezeichnung NVARCHAR(100) NOT NULL,
    Artikelkategorie NVARCHAR(50) NOT NULL,
    MWST DECIMAL(5, 2) NOT NULL,
    MWST_ID INT NOT NULL
);

CREATE TABLE Tabelle_Ereignisse (
    Datum NVARCHAR(20),
    Zeit NVARCHAR(20),
    Mitarbeiter NVARCHAR(50),
    Ereignis NVARCHAR(50),
    Beschreibung NVARCHAR(255)
);
