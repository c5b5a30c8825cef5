-- The empty database that the installer ships as mymovies.mdb, at the version where
-- UpgradeDatabase ends (18). Jet's types as SQLite declares them: COUNTER is INTEGER PRIMARY KEY AUTOINCREMENT,
-- TEXT(255) and MEMO are TEXT COLLATE NOCASE (Jet compares text without regard to case), yes/no is BIT
-- and a date DATETIME. The start command and the tests make mymovies.mdb from this file.
CREATE TABLE tblDatabase (intVersion INTEGER, intAmountReached INTEGER);
CREATE TABLE tblTitles (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcLocalTitle TEXT COLLATE NOCASE, nvcOriginalTitle TEXT COLLATE NOCASE, ntxDescription TEXT COLLATE NOCASE,
  nvcTagLine TEXT COLLATE NOCASE, nvcDirector TEXT COLLATE NOCASE, intDirector INTEGER, intProductionYear INTEGER, datDVDRelease DATETIME,
  intRating INTEGER, intRuntime INTEGER, nvcFolder TEXT COLLATE NOCASE, nvcCover TEXT COLLATE NOCASE, intCoverWidth INTEGER,
  intCoverHeight INTEGER, nvcTrailerUrl TEXT COLLATE NOCASE, bitOnline BIT, intOfflineNumber INTEGER, bitWatched BIT,
  intCertification INTEGER, nvcCertificationCause TEXT COLLATE NOCASE, nvcImportId TEXT COLLATE NOCASE, nvcImportGuid TEXT COLLATE NOCASE,
  intLenter INTEGER, nvcDataProvider TEXT COLLATE NOCASE, nvcDataProviderId TEXT COLLATE NOCASE);
CREATE TABLE tblActors (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, intImageWidth INTEGER,
  intImageHeight INTEGER, ntxBiography TEXT COLLATE NOCASE, nvcDataProvider TEXT COLLATE NOCASE, nvcDataProviderId TEXT COLLATE NOCASE);
CREATE TABLE tblDirectors (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE, nvcImage TEXT COLLATE NOCASE, intImageWidth INTEGER,
  intImageHeight INTEGER, ntxBiography TEXT COLLATE NOCASE, nvcDataProvider TEXT COLLATE NOCASE, nvcDataProviderId TEXT COLLATE NOCASE);
CREATE TABLE tblTitleActor (intID INTEGER PRIMARY KEY AUTOINCREMENT, intTitle INTEGER, intActor INTEGER, nvcCharacter TEXT COLLATE NOCASE);
CREATE TABLE tblCertifications (intID INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE, intSort INTEGER);
CREATE TABLE tblGenres (intId INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE);
CREATE TABLE tblTitleGenre (intID INTEGER PRIMARY KEY AUTOINCREMENT, intTitle INTEGER, intGenre INTEGER);
CREATE TABLE tblLoaners (intID INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE);
CREATE TABLE tblFilters (intID INTEGER PRIMARY KEY AUTOINCREMENT, nvcName TEXT COLLATE NOCASE, intOnline INTEGER, intWatched INTEGER,
  intLentOut INTEGER, intMinProductionYear INTEGER, intMaxProductionYear INTEGER, intMinRuntime INTEGER,
  intMaxRuntime INTEGER, intMinRating INTEGER, intMaxRating INTEGER, intMinCertification INTEGER,
  intMaxCertification INTEGER);
CREATE TABLE tblFilterGenre (intID INTEGER PRIMARY KEY AUTOINCREMENT, intFilter INTEGER, intGenre INTEGER);
CREATE TABLE tblStartMenu (intTitle INTEGER, nvcGuid TEXT COLLATE NOCASE, intPosition INTEGER);
INSERT INTO tblDatabase (intVersion, intAmountReached) VALUES (18, 0);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('G', 1);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('PG', 2);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('PG-13', 3);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('Unrated', 4);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('R', 5);
INSERT INTO tblCertifications (nvcName, intSort) VALUES ('NC-17', 6);
INSERT INTO tblGenres (nvcName) VALUES ('Accessories'), ('Action'), ('Adult'), ('Adventure'), ('Animation'), ('Anime'), ('Classic'), ('Comedy'), ('Crime'), ('Documentary'), ('Drama'), ('Family'), ('Fantasy'), ('Film-Noir'), ('Foreign'), ('Horror'), ('Martial Arts'), ('Music'), ('Musical'), ('Mystery'), ('Romance'), ('Science-Fiction'), ('Short'), ('Special Interest'), ('Sports'), ('Suspense/Thriller'), ('Television'), ('War'), ('Western'), ('Other');
