#!/usr/bin/env bash
# Starts the program: builds if needed, starts MariaDB and the SQL Server stand-in, then runs
# WaterCost.exe under Mono (under Xvfb where there is no display).
set -e
cd "$(dirname "$0")/.."
[ -f out/WaterCost.exe ] || bash scripts/build.sh
. scripts/env.sh
bash stubs/SqlServer/start.sh
cd out && exec mono WaterCost.exe "$@"
