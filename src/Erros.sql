-- The error log, in the data server's database only.
CREATE TABLE "Erros" ("Data" timestamp, "Computador" text, "Programa" text, "Formulario" text, "Rotina" text, "Mensagem" text);
