#!/usr/bin/env bash
# Builds everything and runs all tests: the database is loaded afresh and the site is served on
# 127.0.0.1:8080 while the tests run.
set -e
cd "$(dirname "$0")/.."
bash scripts/install.sh
bash scripts/build.sh
bash scripts/db.sh
bash scripts/serve.sh start
trap 'bash scripts/serve.sh stop' EXIT
dotnet test tests/Alravia.Tests/Alravia.Tests.vbproj --no-build -nologo
