#!/usr/bin/env bash
# Starts the program: the stand-in's database, a build, then the program (under Xvfb where there is no display).
set -e
cd "$(dirname "$0")"
bash stubs/Optima/baza.sh
dotnet build src -nologo -v q
export LANG=pl_PL.UTF-8
if [ -n "$DISPLAY" ]; then mono src/bin/Debug/net48/JKImportHAEvbeto.exe; else xvfb-run -a mono src/bin/Debug/net48/JKImportHAEvbeto.exe; fi
