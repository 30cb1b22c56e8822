-- Stand-in for the SQL Server functions the given SQL calls, as PostgreSQL functions. The host rewrites a bare
-- date part, DateDiff(m, a, b), into DateDiff('m', a, b).

-- DateDiff('m', a, b): the month boundaries crossed from a to b.
create or replace function datediff(part text, a timestamp, b timestamp) returns integer language sql immutable as $$
    select case when lower(part) in ('m', 'mm', 'month')
        then ((extract(year from b) - extract(year from a)) * 12 + extract(month from b) - extract(month from a))::integer end
$$;

create or replace function getdate() returns timestamp language sql stable as $$ select localtimestamp $$;

create or replace function month(d timestamp) returns integer language sql immutable as $$ select extract(month from d)::integer $$;

create or replace function year(d timestamp) returns integer language sql immutable as $$ select extract(year from d)::integer $$;
