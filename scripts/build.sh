#!/usr/bin/env bash
# Builds every project of the solution into out/ (the program's StartupPath).
set -e
cd "$(dirname "$0")/.."
dotnet build WaterCost.sln -nologo -v q -clp:ErrorsOnly "$@"
