-- Table tnc of TNC.mdb: one row per verse. Form1 only updates eng_verse of existing rows.
CREATE TABLE tnc (
  book_n INTEGER NOT NULL,
  chap_n INTEGER NOT NULL,
  verse_n INTEGER NOT NULL,
  eng_verse TEXT,
  PRIMARY KEY (book_n, chap_n, verse_n)
);
