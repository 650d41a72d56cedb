CREATE TABLE EMailsToSend (
  emID VARCHAR(50) NOT NULL PRIMARY KEY,
  emTo TEXT,
  emCC TEXT,
  emBCC TEXT,
  emFrom VARCHAR(255),
  emSubject VARCHAR(255),
  emBody TEXT,
  emHTMLBody TEXT,
  emAttachments TEXT,
  emPrioritaet INTEGER,
  SendeDatumGeplant DATETIME,
  SendeDatum DATETIME,
  Status INTEGER,
  Freigabe INTEGER,
  ec INTEGER DEFAULT 0,
  LetzterFehler TEXT,
  DeliveredTo TEXT,
  Code VARCHAR(255),
  Name VARCHAR(255),
  AdressenName VARCHAR(255)
);
CREATE TABLE sysOptions (
  Name VARCHAR(255) NOT NULL PRIMARY KEY,
  Wert TEXT
);
