-- Stand-in for the host's SQL Server database: the tables that the module and the stubs use, on PostgreSQL.
create function isnull(text, text) returns text language sql immutable as 'select coalesce($1, $2)';

create table dbDBFILE01 (Id serial primary key, ParentId int, OptionName text, Description text, TIPO01 text, ARCHIVO01 text,
    PARAM01 text, OptionId int, Icon bytea, UrlDocumentation text, ProgramCode text);
create table dbRibbonConfiguration (Id serial primary key, ParentId int, Description text, ItemOrder int, ItemType text,
    ProgramCode text, MenuOptionId int);
create table dbClientConfiguration (BackgroundImage text);
insert into dbClientConfiguration values (null);
create table gMaestra (VersionAud_Sucursal text);
insert into gMaestra values ('1');
