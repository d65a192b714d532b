#!/usr/bin/env bash
# Builds every project and runs every test suite.
set -euo pipefail
cd "$(dirname "$0")"
dotnet test 001_ANSI2UTF802/tests
