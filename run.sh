#!/usr/bin/env bash
# bash run.sh test:  installs what is missing, builds everything and runs the tests.
# bash run.sh start: builds, starts the clinic service stand-in, creates the database if it is
#                    missing and opens the program.
set -euo pipefail
cd "$(dirname "$0")"

packages="mono-runtime mono-devel libmono-system-windows-forms4.0-cil libmono-system-web-services4.0-cil
  libmono-system-configuration4.0-cil libmono-system-data4.0-cil libmono-system-xml-linq4.0-cil
  libmono-sqlite4.0-cil sqlite3 xvfb xauth"
missing=$(for p in $packages; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends $missing >/dev/null
fi

case "${1:-}" in
test)
  dotnet build -nologo -v q tests/UpdateBillingPart.Tests.vbproj
  cd tests/bin/Debug/net48
  # Mono reads the program's web service setting from the entry assembly's config, so the runner
  # runs beside the tests in this domain, with the tests' config as its own.
  cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net462/* .
  cp UpdateBillingPart.Tests.dll.config xunit.console.exe.config
  xvfb-run -a mono xunit.console.exe UpdateBillingPart.Tests.dll -noappdomain
  ;;
start)
  dotnet build -nologo -v q stubs/ClinicServices/ClinicServices.vbproj
  dotnet build -nologo -v q src/UpdateBillingPart.vbproj
  mono stubs/ClinicServices/bin/Debug/net48/ClinicServices.exe "$(grep -o 'http://[^<]*' src/App.config)" &
  trap 'kill $!' EXIT
  [ -f clinic.db ] || sqlite3 clinic.db < src/schema.sql
  if [ -n "${DISPLAY:-}" ]; then
    mono src/bin/Debug/net48/UpdateBillingPart.exe
  else
    xvfb-run -a mono src/bin/Debug/net48/UpdateBillingPart.exe
  fi
  ;;
*)
  echo "usage: bash run.sh test|start" >&2
  exit 2
  ;;
esac
