#!/usr/bin/env bash
# Builds and runs the tests, starting what they need: PostgreSQL with the ralvania role and the
# eSocial stand-in on port 18089 (stopped on exit).
set -euo pipefail
cd "$(dirname "$0")/.."
export PGPASSWORD=ralvania MONO_IOMAP=all
if ! pg_lsclusters -h | grep -q online; then pg_ctlcluster 15 main start; fi
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname='ralvania'\"" | grep -q 1 ||
  su postgres -c "psql -c \"CREATE ROLE ralvania LOGIN SUPERUSER PASSWORD 'ralvania'\""
export RALVANIA_TEST_CERT="$(tests/certificado.sh)"
dotnet build -v q -nologo stubs/eSocialServer/eSocialServer.vbproj >/dev/null
mono stubs/eSocialServer/bin/Debug/net48/eSocialServer.exe 18089 &
servidor=$!
trap 'kill $servidor' EXIT
xvfb-run -a dotnet test tests/RalvaNia.Tests.vbproj "$@"
