-- Rows a first start needs: the configuration row, the user group db_owner and the seed account.
INSERT INTO Konfig (DelovGod, Drzava, DaliFtp, ResetirajPodvid, StazVoMeseci, DefTimeOutIzv, SlikaDocPodigni,
  ArhivaSoCFMA, patekaFtp, username, pass, gledaj_dandokmaska, kom_banki_sifr, SlikaRabPodigni)
VALUES (YEAR(CURDATE()), 'MK', 'N', 'N', 'N', 30, 'B', 'D', '', '', '', 'N', 'N', 'N');
INSERT INTO GrupiKor (Sifra_GrKor, ImeGrKor) VALUES ('db_owner', 'Sopstvenik na bazata');
INSERT INTO Korisnici (Korisnik, Sifra_GrKor) VALUES ('arhiva', 'db_owner');
