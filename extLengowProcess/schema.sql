CREATE TABLE Options (Nom NVARCHAR(50) PRIMARY KEY, Valeur NVARCHAR(255));
INSERT INTO Options (Nom, Valeur) VALUES ('Delais', '24');
INSERT INTO Options (Nom, Valeur) VALUES ('Fichier', 'catalogue.xml');
CREATE TABLE Articles (Reference NVARCHAR(50) PRIMARY KEY, Designation NVARCHAR(255), Description NVARCHAR(4000), Prix DECIMAL(10, 2), Stock INT);
