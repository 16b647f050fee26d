-- Sample ERP database for Aplicativo=superus, reached through the Oracle client stand-in (stubs/Oracle.ManagedDataAccess)
-- on PostgreSQL: the database is SERVICE_NAME (Schema setting), the schema is Banco. Only what FormAplicativo reads.
CREATE SCHEMA superus;
CREATE TABLE superus.produtos (codigo INT, loja INT, nome VARCHAR(100), grupo VARCHAR(60), precovenda NUMERIC(12,2), promocao NUMERIC(12,2),
  estoque NUMERIC(12,3), PRIMARY KEY (codigo, loja));
CREATE VIEW superus.vi_sicon_delivery_produtos AS SELECT * FROM superus.produtos;
INSERT INTO superus.produtos VALUES (1001,1,'ARROZ TIPO 1 5KG','MERCEARIA',25.90,0,40),(1002,1,'FEIJAO CARIOCA 1KG','MERCEARIA',8.49,7.99,60),
  (1003,1,'REFRIGERANTE COLA 2L','BEBIDAS',9.99,0,30),(1004,1,'PAO FRANCES KG','PADARIA',14.90,0,12.5),(1005,1,'DETERGENTE 500ML','LIMPEZA',2.79,0,100),
  (1001,2,'ARROZ TIPO 1 5KG','MERCEARIA',26.50,0,8),(1003,2,'REFRIGERANTE COLA 2L','BEBIDAS',10.49,9.49,0);
