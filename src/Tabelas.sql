-- The eleven tables that the backup copies, the same in the data server's database and in the
-- backup database.
CREATE TABLE "Movimentação" ("Codigo" integer PRIMARY KEY, "Data" timestamp, "Valor" numeric(12,2));
CREATE TABLE "Cartões Pagos Local" ("Cartao" integer, "Data" timestamp, "Valor" numeric(12,2));
CREATE TABLE "Contas Fechadas" ("Conta" integer, "Data" timestamp, "Total" numeric(12,2));
CREATE TABLE "Cartoes Gerados" ("Cartao" integer PRIMARY KEY, "Data" timestamp);
CREATE TABLE "Cartões Bloqueados" ("Cartao" integer PRIMARY KEY, "Motivo" text);
CREATE TABLE "Cartões Ocorrencias Local" ("Cartao" integer, "Data" timestamp, "Ocorrência" text);
CREATE TABLE "Estoque" ("Produto" integer PRIMARY KEY, "Quantidade" numeric(12,3));
CREATE TABLE "Composições" ("Produto" integer, "Insumo" integer, "Quantidade" numeric(12,3));
CREATE TABLE "Clientes" ("Codigo" integer PRIMARY KEY, "Nome" text, "Telefone" text);
CREATE TABLE "Funcionários" ("Codigo" integer PRIMARY KEY, "Nome" text);
CREATE TABLE "Funcionários Acesso" ("Codigo" integer, "Data" timestamp);
