-- The tables that the dynamic query search page reads.
CREATE TABLE mmdynmodule (
    modl_code numeric PRIMARY KEY,
    modl_name varchar(100),
    sht_name varchar(20),
    active char(1)
);
CREATE TABLE submenu (
    nmain_menu numeric PRIMARY KEY,
    submenu_name varchar(100),
    cmodule varchar(20),
    entry_report char(1)
);
CREATE TABLE mmreports (
    rpt_code numeric PRIMARY KEY,
    rpt_name varchar(200),
    rpt_qry varchar(4000),
    modl_code numeric,
    nmain_menu numeric
);
