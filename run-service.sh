#!/usr/bin/env bash
# Starts the host service under mono-service with the settings that ship with it.
# Stop it with: kill $(cat "${LOCK:-/tmp/CabineTRACKHost.lock}")
set -euo pipefail
cd "$(dirname "$0")"
LOCK=${LOCK:-/tmp/CabineTRACKHost.lock}
dotnet build 002_CabineTRACKHostService/src/CabineTRACKHostService.vbproj -nologo -v q
bin=002_CabineTRACKHostService/src/bin/Debug/net48
# The service reads its settings from the machine-wide application data folder (/usr/share on Mono).
mkdir -p /usr/share/CabineTRACK
cp 002_CabineTRACKHostService/CabineTrackHostSvc.Config.json /usr/share/CabineTRACK/
export MONO_IOMAP=all MONO_EVENTLOG_TYPE=${MONO_EVENTLOG_TYPE:-local:/tmp/CabineTRACK-eventlog}
mono-service -l:"$LOCK" -d:"$bin" CabineTRACKHostService.exe
echo "started; lock file $LOCK; event log in ${MONO_EVENTLOG_TYPE#local:}"
