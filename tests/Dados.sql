-- The data server's rows for the tests.
TRUNCATE "Movimentação", "Cartões Pagos Local", "Contas Fechadas", "Cartoes Gerados", "Cartões Bloqueados",
    "Cartões Ocorrencias Local", "Estoque", "Composições", "Clientes", "Funcionários", "Funcionários Acesso", "Erros";
INSERT INTO "Movimentação" VALUES (1, '2026-12-01 10:00', 12.5), (2, '2026-12-02 11:30', 7.25), (3, NULL, NULL);
INSERT INTO "Cartões Pagos Local" VALUES (10, '2026-12-01 12:00', 30);
INSERT INTO "Contas Fechadas" VALUES (5, '2026-12-01 13:00', 99.9), (6, '2026-12-01 14:00', 1);
INSERT INTO "Cartoes Gerados" VALUES (10, '2026-12-01 09:00');
INSERT INTO "Cartões Bloqueados" VALUES (11, 'Perdido');
INSERT INTO "Cartões Ocorrencias Local" VALUES (10, '2026-12-01 12:05', 'Cartão com "aspas" e ç');
INSERT INTO "Estoque" VALUES (1, 3.5), (2, 0);
INSERT INTO "Composições" VALUES (1, 2, 0.25);
INSERT INTO "Clientes" VALUES (1, 'José', NULL), (2, 'Maria', '2199999');
INSERT INTO "Funcionários" VALUES (1, 'Ana');
INSERT INTO "Funcionários Acesso" VALUES (1, '2026-12-01 08:00');
