-- Sample ERP database for Aplicativo=sysmo (PostgreSQL), in the schema named by Schema: only what FormAplicativo reads.
CREATE SCHEMA sysmo;
CREATE TABLE sysmo.categoria (codigocategoria INT PRIMARY KEY, descricaocategoria VARCHAR(60));
CREATE TABLE sysmo.produto (codigoproduto INT, codigoempresa INT, descricaoproduto VARCHAR(100), codigocategoriaproduto INT,
  precoatual NUMERIC(12,2), estoqueatual NUMERIC(12,3), PRIMARY KEY (codigoproduto, codigoempresa));
CREATE TABLE sysmo.promocao (codigoproduto INT, codigoempresa INT, valorliquido NUMERIC(12,2), datainicio TIMESTAMP, datafim TIMESTAMP);
CREATE VIEW sysmo.vw_categoria_produto AS SELECT * FROM sysmo.categoria;
CREATE VIEW sysmo.vw_produto AS SELECT * FROM sysmo.produto;
CREATE VIEW sysmo.vw_promocao AS SELECT * FROM sysmo.promocao;
INSERT INTO sysmo.categoria VALUES (1,'Mercearia'),(2,'Bebidas'),(3,'Padaria'),(4,'Limpeza');
INSERT INTO sysmo.produto VALUES (1001,1,'Arroz Tipo 1 5kg',1,25.90,40),(1002,1,'Feijão Carioca 1kg',1,8.49,60),(1003,1,'Refrigerante Cola 2L',2,9.99,30),
  (1004,1,'Pão Francês kg',3,14.90,12.5),(1005,1,'Detergente 500ml',4,2.79,100),(1001,2,'Arroz Tipo 1 5kg',1,26.50,8),(1003,2,'Refrigerante Cola 2L',2,10.49,0);
INSERT INTO sysmo.promocao VALUES (1002,1,7.99,now() - interval '1 day',now() + interval '3650 days'),
  (1003,1,5.00,now() - interval '30 days',now() - interval '20 days'),(1003,2,9.49,now() - interval '1 day',now() + interval '3650 days');
