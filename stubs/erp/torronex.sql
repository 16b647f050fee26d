-- Sample ERP database for Aplicativo=torronex (MySQL/MariaDB): only what FormAplicativo reads.
CREATE TABLE est_pro_gru (IDGrupo INT PRIMARY KEY, Nome VARCHAR(60), EnviarWeb TINYINT);
CREATE TABLE est_pro (IDProduto INT PRIMARY KEY, CodBarras VARCHAR(20) NOT NULL DEFAULT '', Nome VARCHAR(100), IDGrupo INT);
CREATE TABLE est_est (IDProduto INT, IDEmpresa INT, EstAtual DECIMAL(12,3), PRIMARY KEY (IDProduto, IDEmpresa));
CREATE TABLE est_pro_pre_tab (IDProduto INT, IDEmpresa INT, IDTabPreco INT, ValorVenda DECIMAL(12,2), ValorPromo DECIMAL(12,2),
  PRIMARY KEY (IDProduto, IDEmpresa, IDTabPreco));
INSERT INTO est_pro_gru VALUES (1,'Mercearia',1),(2,'Bebidas',1),(3,'Padaria',1),(4,'Limpeza',1),(5,'Bazar',0);
INSERT INTO est_pro VALUES (1001,'7891000000011','Arroz Tipo 1 5kg',1),(1002,'7891000000028','Feijão Carioca 1kg',1),
  (1003,'7891000000035','Refrigerante Cola 2L',2),(1004,'','Pão Francês kg',3),(1005,'7891000000059','Detergente 500ml',4),
  (1006,'7891000000066','Carvão 3kg',5);
INSERT INTO est_est VALUES (1001,1,40),(1002,1,60),(1003,1,30),(1004,1,12.5),(1005,1,100),(1006,1,15),
  (1001,2,8),(1002,2,20),(1003,2,0),(1004,2,3),(1005,2,45),(1006,2,5);
INSERT INTO est_pro_pre_tab VALUES (1001,1,6,25.90,0),(1002,1,6,8.49,7.99),(1003,1,6,9.99,0),(1004,1,6,14.90,0),(1005,1,6,2.79,0),(1006,1,6,22.00,0),
  (1001,2,6,26.50,0),(1002,2,6,8.99,0),(1003,2,6,10.49,9.49),(1004,2,6,15.90,0),(1005,2,6,2.99,0),(1006,2,6,23.00,0),
  (1001,1,1,24.00,0);
