-- Stand-in for the tables of the remote SQL Server database BDComandas (opened as BDComandas.db)
CREATE TABLE comandas (id TEXT, Email TEXT, Terminal TEXT, Campo1 TEXT, Campo2 TEXT, Campo3 TEXT, Numerico1 INT DEFAULT 0, Numerico5 INT DEFAULT 0);
CREATE TABLE comandasPcs (deleted BIT DEFAULT 0, Email TEXT, Terminal TEXT, Numerico1 INT DEFAULT 0, Numerico2 INT DEFAULT 0, Numerico3 INT DEFAULT 0, Numerico4 INT DEFAULT 0, Numerico5 INT DEFAULT 0);
