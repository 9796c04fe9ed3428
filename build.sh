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
      cp stubs/native/*.so "$dir/" 2>/dev/null || true
      if [ -f "$dir/$asm.config" ] && ! grep -q dllmap "$dir/$asm.config"; then
        # keep the binding redirects the SDK wrote; add the dll maps to them
        sed -i "/<configuration>/r /dev/stdin" "$dir/$asm.config" < <(grep dllmap stubs/native/dllmap.config)
      elif [ ! -f "$dir/$asm.config" ]; then
        cp stubs/native/dllmap.config "$dir/$asm.config"
      fi
    fi
  done
done
