#!/usr/bin/env bash
# Builds every project of Parts.slnx and runs every test assembly under Mono and Xvfb.
# Needs MariaDB running on 127.0.0.1 with the project's databases (see README).
set -uo pipefail
cd "$(dirname "$0")"
dotnet build Parts.slnx -nologo -v q || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
rc=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  # Each assembly gets a home of its own: Mono keeps the file dialogs' last folder and the user's registry there.
  home=$(mktemp -d)
  HOME=$home timeout 1200 xvfb-run -a mono "$runner" "$dll" -parallel none -noshadow || rc=1
  rm -rf "$home"
done
exit $rc
