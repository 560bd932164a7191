#!/bin/bash
# Starts PostgreSQL 15 and creates the roles the program logs in with and the sample practice's databases.
set -euo pipefail
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
SELECT 'CREATE ROLE "CF" LOGIN' WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'CF') \gexec
SELECT 'CREATE ROLE "CF2012" LOGIN' WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'CF2012') \gexec
ALTER ROLE "CF" PASSWORD '<CF_PASSWORD>';
ALTER ROLE "CF2012" PASSWORD '<CF2012_PASSWORD>';
SELECT format('CREATE DATABASE %I OWNER "CF"', d) FROM unnest(ARRAY['cfex', 'cfdv', 'cfea']) AS d
  WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = d) \gexec
GRANT ALL ON DATABASE cfex, cfdv, cfea TO "CF2012";
SQL
