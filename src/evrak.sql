-- Database evrak: the scanned files that Form1's backup run uploads. guntar is the day as
-- yyyymmdd, as tarihsayi builds it.
CREATE TABLE IF NOT EXISTS `1_scan` (
  kayitno INT NOT NULL,
  did INT NOT NULL,
  yer VARCHAR(50) NOT NULL,
  tip INT NOT NULL,
  guntar CHAR(8) NOT NULL
);
