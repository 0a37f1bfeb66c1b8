-- T-SQL functions, operators and catalog views that the SQL Server stand-in leaves to PostgreSQL.
create extension if not exists citext;
create or replace function isnull(anycompatible, anycompatible) returns anycompatible
  as 'select coalesce($1, $2)' language sql immutable;
create or replace function len(text) returns int as 'select length(rtrim($1))' language sql immutable;
create or replace function getdate() returns timestamp as 'select localtimestamp(3)' language sql stable;
create operator + (leftarg = text, rightarg = text, function = textcat);
create schema if not exists sys;
create or replace view sys.columns as
  select attrelid::int as object_id, attname::citext as name from pg_attribute where attnum > 0 and not attisdropped;
create or replace function object_id(text) returns int as $$
  select oid::int from pg_class
  where relname = lower(regexp_replace(replace(replace($1, '[', ''), ']', ''), '^.*\.', '')) and relkind in ('r', 'v')
  limit 1 $$ language sql stable;
-- SQL Server compares text with numbers by converting the text, as in "code > 5" on a text code.
create cast (varchar as int) with inout as implicit;
create cast (text as int) with inout as implicit;
-- isnull(x, '') gives SQL Server's conversion of '' to x's type: 0, the zero date 1900-01-01, or ''.
create or replace function isnull_blank(v anyelement) returns anyelement as $$
begin
  if v is not null then return v; end if;
  if pg_typeof(v) in ('integer'::regtype, 'bigint'::regtype, 'numeric'::regtype, 'double precision'::regtype) then return '0'; end if;
  if pg_typeof(v) = 'timestamp'::regtype then return '1900-01-01'; end if;
  return '';
end $$ language plpgsql immutable;
