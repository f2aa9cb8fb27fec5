-- The tables of the Mate database, with only the columns that H0291HT uses.
CREATE TABLE hacyu (kaisya NUMBER(4) NOT NULL, import_file VARCHAR2(255));
CREATE TABLE tagtr (kaisya NUMBER(4) NOT NULL, import_file VARCHAR2(255));
CREATE TABLE haibn_m2 (kaisya NUMBER(4) NOT NULL, import_file VARCHAR2(255));
CREATE TABLE syohn (
  cd NUMBER(13) NOT NULL,
  kaisya NUMBER(4) NOT NULL,
  maker NUMBER(8) NOT NULL,
  bumon NUMBER(4) NOT NULL,
  hinban VARCHAR2(50) NOT NULL,
  color VARCHAR2(20),
  ssize VARCHAR2(20),
  dkin NUMBER(11,2) NOT NULL,
  ukin NUMBER(11,2) NOT NULL,
  deldate NUMBER(8) DEFAULT 0 NOT NULL,
  PRIMARY KEY (kaisya, cd)
);
