#!/usr/bin/env bash
# Builds every part and the tests.
set -e
cd "$(dirname "$0")/.."
dotnet build Alravia.sln -nologo -v q
