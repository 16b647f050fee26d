-- Sample ERP database for Aplicativo=parse (MySQL/MariaDB): only what FormAplicativo reads.
CREATE TABLE ecommerce (CodigoInt INT, CodigoEan VARCHAR(20) NOT NULL DEFAULT '', Descricao VARCHAR(100), Categoria VARCHAR(60),
  Valor DECIMAL(12,2), ValorPromo DECIMAL(12,2) NULL, Estoque DECIMAL(12,3), loja INT, PRIMARY KEY (CodigoInt, loja));
INSERT INTO ecommerce VALUES (1001,'7891000000011','Arroz Tipo 1 5kg','Mercearia',25.90,NULL,40,1),
  (1002,'7891000000028','Feijão Carioca 1kg','Mercearia',8.49,7.99,60,1),(1003,'7891000000035','Refrigerante Cola 2L','Bebidas',9.99,NULL,30,1),
  (1004,'','Pão Francês kg','Padaria',14.90,NULL,12.5,1),(1005,'7891000000059','Detergente 500ml','Limpeza',2.79,NULL,100,1),
  (1001,'7891000000011','Arroz Tipo 1 5kg','Mercearia',26.50,NULL,8,2),(1003,'7891000000035','Refrigerante Cola 2L','Bebidas',10.49,9.49,0,2);
