-- The tests' own rows: two modules with report submenus, one inactive, one with only an entry submenu.
INSERT INTO mmdynmodule VALUES (1, 'payroll', 'PAY', 'Y'), (2, 'INVENTORY', 'INV', 'Y'),
    (3, 'archive', 'ARC', 'N'), (4, 'accounts', 'ACC', 'Y');
INSERT INTO submenu VALUES (10, 'stock reports', 'INV', 'R'), (11, 'issue reports', 'INV', 'R'),
    (12, 'entry forms', 'INV', 'E'), (20, 'salary', 'PAY', 'R'), (30, 'old', 'ARC', 'R'), (40, 'ledger', 'ACC', 'E');
INSERT INTO mmreports VALUES (101, 'o''brien stock', 'q', 2, 11), (102, 'aged items', 'q', 2, 11),
    (103, 'closing stock', 'q', 2, 11), (104, 'stock ledger', 'q', 2, 10), (105, 'entry list', 'q', 2, 12),
    (201, 'salary sheet', 'q', 1, 20);
