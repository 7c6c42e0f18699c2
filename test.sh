#!/usr/bin/env bash
# Builds every project and runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build
dotnet test --no-build
