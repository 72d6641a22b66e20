-- Stand-in for the tables of the remote SQL Server database BD2017 (opened as BD2017.db)
CREATE TABLE Licencias (id TEXT, nickFacebook TEXT, mensaje TEXT, estado INT DEFAULT 0, tipolicencia INT DEFAULT 0, FechaCaducidad TEXT);
