#!/usr/bin/env bash
# Builds every project of GPR.sln and the native stand-ins, then puts the native libraries and
# their mono dll maps next to every assembly that calls them.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build GPR.sln -nologo -v q -clp:NoSummary
make -s -C stubs/native
for dir in $(find . -path ./stubs/native -prune -o -type d -path '*/bin/*' -print); do
  for asm in DataManagerNET.dll GREDBasic.dll HDDataConverter.exe; do
    if [ -f "$dir/$asm" ]; then
      cp stubs/native/*.so "$dir/"
      cp stubs/native/dllmap.config "$dir/$asm.config"
    fi
  done
done
