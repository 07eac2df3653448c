#!/usr/bin/env bash
# Builds everything and runs all tests.
set -e
cd "$(dirname "$0")/.."
bash scripts/install.sh
bash scripts/build.sh
bash scripts/db.sh
dotnet test tests/Alravia.Tests/Alravia.Tests.vbproj --no-build -nologo
