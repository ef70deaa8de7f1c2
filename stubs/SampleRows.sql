-- Sample rows for tries and tests: rate 1 is 19 %, rate 2 is 7 %; Aktionen is the tenth category
-- name and so not listed; Snacks has no articles; Suppen has neither rate.
INSERT INTO Tabelle_Mehrwertsteuersatz (MWST_ID, MWST) VALUES (2, 7.00);
INSERT INTO Tabelle_Mehrwertsteuersatz (MWST_ID, MWST) VALUES (1, 19.00);

INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (1, 'Getränke');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (2, 'Speisen');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (3, 'Desserts');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (4, 'Suppen');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (5, 'Snacks');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (10, 'Aktionen');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (6, 'Salate');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (7, 'Kaffee');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (8, 'Eis');
INSERT INTO Tabelle_Button_Name (Button_ID, Button_Name) VALUES (9, 'Frühstück');

INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Cola', 'Getränke', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Wasser', 'Getränke', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Schnitzel', 'Speisen', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Pizza', 'Speisen', 7.00, 2);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Tiramisu', 'Desserts', 7.00, 2);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Gulasch', 'Suppen', 16.00, 0);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Salatteller', 'Salate', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Beilagensalat', 'Salate', 7.00, 2);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Espresso', 'Kaffee', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Cappuccino', 'Kaffee', 7.00, 2);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Eisbecher', 'Eis', 19.00, 1);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Spaghettieis', 'Eis', 7.00, 2);
INSERT INTO Tabelle_Artikelliste (Artikelbezeichnung, Artikelkategorie, MWST, MWST_ID) VALUES ('Croissant', 'Frühstück', 7.00, 2);
