CREATE TABLE Messages (
  MesID INTEGER PRIMARY KEY AUTOINCREMENT,
  MesTitle TEXT,
  MesContent TEXT,
  MesReturn TEXT,
  MesGuest TEXT,
  MesEmail TEXT,
  MesHomePage TEXT,
  MesQQ INTEGER,
  MesIP TEXT,
  MesHeadPic INTEGER,
  MesAddTime TEXT,
  MesPub BIT,
  MesTop BIT
);
CREATE TABLE Managers (ManagerName TEXT, ManagerPass TEXT);
CREATE TABLE IP (IPAddress TEXT);
INSERT INTO Managers (ManagerName, ManagerPass) VALUES ('demoadmin', '123456');
