-- The project's tables (PostgreSQL). Run after stubs/sqlserver.sql.
create table hydj (
    _Identify serial primary key,
    billno text,
    billdate date,
    shdw text,
    ghdw text,
    sj text,
    hk numeric(12, 2),
    yf numeric(12, 2),
    zffs text,
    jzbz text default '未结帐',
    shbz text default '0',
    fkfs text,
    bz text,
    xgsj timestamp
);
create table yhdw (_Identify serial primary key, bm text, name text);
create table ghdw (_Identify serial primary key, bm text, name text);
create table sj (_Identify serial primary key, bm text, name text);
create table users (name text primary key, "group" text, password text);
insert into users values ('admin', '管理员', '');
