#!/usr/bin/env bash
# Starts FenmeRel as the site PC runs it, here under mono-service, in the foreground, with the
# stand-ins of stubs/: SQL Server Express, the central web service, the registry values of
# stubs/cypress-values.xml and the site scripts of stubs/bin. Ctrl-C stops the service (OnStop)
# and the stand-ins. The working folder is $FENMEREL_SITE (default /tmp/fenmerel-site); the
# service's log is FenmeRelLog.txt there, the central stand-in's files are in central/.
set -eu
root=$(cd "$(dirname "$0")" && pwd)
site=${FENMEREL_SITE:-/tmp/fenmerel-site}

for project in src/FenmeRel.vbproj stubs/SqlExpress/SqlExpress.vbproj stubs/Central/Central.vbproj; do
    dotnet build -nologo -v q "$root/$project" > /dev/null
done

# The Windows folders that the code names, as Mono sees them, and the registry key Software\Cypress.
mkdir -p "$site/C:\\Inetpub\\wwwroot\\log" "$site/C:\\TALVITRALog" "$site/C:/Program Files/Fabrikam Sensors" \
         "$site/registry/LocalMachine/software/cypress"
cp "$root/stubs/cypress-values.xml" "$site/registry/LocalMachine/software/cypress/values.xml"

export MONO_REGISTRY_PATH="$site/registry"
export NTLM_USER_FILE="$root/stubs/ntlm_user.txt"
export PATH="$root/stubs/bin:$PATH"
url=$(sed -n 's/.*"FenmeRel_TALVITRAWebService_Service" value="\([^"]*\)".*/\1/p' "$root/src/app.config")

setsid mono "$root/stubs/SqlExpress/bin/Debug/net48/SqlExpress.exe" "$site/TALVITRAData.sqlite" "$root/src/TALVITRAData.sql" &
sql=$!
setsid mono "$root/stubs/Central/bin/Debug/net48/Central.exe" "$url" "$site/central" &
central=$!
rm -f "$site/FenmeRel.lock"
setsid mono-service --no-daemon -l:"$site/FenmeRel.lock" -d:"$site" "$root/src/bin/Debug/net48/FenmeRel.exe" &
service=$!

trap 'kill $service' INT TERM
wait $service || wait $service || true
kill $sql $central
