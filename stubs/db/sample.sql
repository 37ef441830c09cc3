-- Sample data of the SQLite stand-in database: one school, the reference lists, one advisor
-- and three requests (see README: 101 formula, 102 abroad with Franfinance, 103 locked).
INSERT INTO Ecole VALUES ('Ecole DrataVik', 'contact@ecole.example', '12 rue des Ecoles, 75005 Paris', '0140000000');
INSERT INTO Pay VALUES ('FRA', 'France'), ('BEL', 'Belgique'), ('CHE', 'Suisse');
INSERT INTO Dip VALUES ('BAC', 'Baccalauréat', 0), ('BTS', 'BTS', 0), ('LIC', 'Licence', 0),
  ('N3', 'Niveau 3 (CAP, BEP)', 1), ('N4', 'Niveau 4 (Bac)', 1), ('N5', 'Niveau 5 (Bac+2)', 1);
INSERT INTO SitPro VALUES ('SAL', 'Salarié'), ('DEM', 'Demandeur d''emploi'), ('ETU', 'Etudiant');
INSERT INTO SitInd VALUES ('CEL', 'Célibataire'), ('MAR', 'Marié(e)');
INSERT INTO ModReg VALUES ('CHQ', 'Chèque', 'O', 'O', 2, 3), ('VIR', 'Virement', 'O', 'O', 1, 2),
  ('PRL', 'Prélèvement', 'N', 'O', 4, 1), ('CB', 'Carte bancaire', 'O', 'N', 3, 4);
INSERT INTO JouEch VALUES (5, 'O'), (10, 'O'), (15, 'O'), (20, 'N');
INSERT INTO ParGen VALUES ('contact@ecole.example', 'dossiers@franfinance.example', 'smtp.ecole.example');
INSERT INTO ModEma VALUES (3, 'Confirmation', 'Votre demande d''inscription a bien été reçue.'),
  (4, 'Confirmation et recontact', 'Votre demande d''inscription a bien été reçue. Votre conseiller vous recontactera.');
INSERT INTO TelCon VALUES ('TC01', 'Claire Martin', 'claire.martin@ecole.example', '0145678901', '', 'https://questionnaire.ecole.example/');

INSERT INTO ProEle (ProEle, Civ, Nom, Pre, DatNai, VilNai, Ema, Tel1, NumVoi, Voi, CodPos, Vil, PayNat, Pay, DipNivEtu, Dip1, SitPro, SitInd, NomEnf, StaEle)
  VALUES (1001, 'Mme', 'Durand', 'Anne', 19990412, 'Lyon', 'anne.durand@mail.example', '0611223344', '3', 'rue Victor Hugo', '69002', 'Lyon', '', 'FRA', 'N4', 'BAC', 'ETU', 'CEL', 0, 'DEM'),
         (1002, 'M.', 'Peeters', 'Luc', 19950101, 'Liège', 'luc.peeters@mail.example', '0470112233', '8', 'rue Haute', '4000', 'Liège', 'BEL', 'BEL', 'N5', 'BTS', 'SAL', 'MAR', 2, 'DEM'),
         (1003, 'M.', 'Bernard', 'Paul', 20000305, 'Nantes', 'paul.bernard@mail.example', '0622334455', '1', 'place Royale', '', '', 'FRA', 'FRA', 'N4', 'BAC', 'DEM', 'CEL', 0, 'DEM');
INSERT INTO ProConEns (ProConEns, ProEle, TelCon, DatCon, LisQueOri, FraFin, EtaDI, EtaVer, ModRegAco, ModRegMen, JouEch)
  VALUES (101, 1001, 'TC01', 20261201, 'Q1', 'N', 1, 0, '', '', 0),
         (102, 1002, 'TC01', 20261202, 'Q1', 'O', 1, 0, '', '', 0),
         (103, 1003, 'TC01', 20261203, 'Q1', 'N', 3, 1, 'CHQ', 'PRL', 10);
INSERT INTO ProConEnsFmt VALUES
  (101, 'BTSCOM', '', 'F', 'BTS Commerce international', 2400), (101, 'BTSCOM', 'OPTANG', 'UF', 'Anglais renforcé', 200),
  (101, 'BTSCOM', 'OPTSTA', 'UF', 'Stage accompagné', 150), (101, 'CAPPET', '', 'F', 'CAP Petite enfance', 1800),
  (101, 'CAPPET', 'OPTSEC', 'UF', 'Secourisme', 100), (101, 'CAPPET', 'OPTPSY', 'UF', 'Psychologie de l''enfant', 120),
  (101, 'CAPPET', 'OPTNUT', 'UF', 'Nutrition', 90),
  (102, 'BTSGES', '', 'F', 'BTS Gestion de la PME', 3600), (102, 'BTSGES', 'OPTCPT', 'UF', 'Comptabilité avancée', 300),
  (103, 'CAPPET', '', 'F', 'CAP Petite enfance', 1800), (103, 'CAPPET', 'OPTSEC', 'UF', 'Secourisme', 100);
INSERT INTO ProUniFmt VALUES (102, 'BTSGES', ''), (103, 'CAPPET', ''), (103, 'CAPPET', 'OPTSEC');
INSERT INTO ProConEnsForFin VALUES
  (101, 1, 0, 'O', 'Paiement comptant', 1, 5, 0, 0, 2280),
  (101, 2, 0, 'O', 'Paiement en 10 mensualités', 10, 0, 400, 200, 2400),
  (101, 3, 0, 'N', 'Paiement en 20 mensualités', 20, 0, 200, 110, 2400),
  (103, 4, 1, 'O', 'Paiement en 6 mensualités', 6, 0, 300, 250, 1800);
INSERT INTO ProFin VALUES
  (7, 1, 102, 8, 0, 3600, 0, 12, 4.5, 4.6, 308.5, 102, 3702),
  (12, 1, 102, 8, 0, 3600, 0, 24, 5.9, 6.07, 159.4, 225.6, 3825.6),
  (12, 2, 102, 5, 0, 3600, 600, 36, 6.5, 6.7, 91.9, 308.4, 3908.4),
  (12, 3, 102, 1, 0, 3600, 300, 12, 3.9, 3.97, 280.8, 69.6, 3669.6),
  (12, 4, 102, 1, 0, 3600, 1000, 20, 4.9, 5.01, 135.6, 112, 3712);
