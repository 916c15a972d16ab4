#!/usr/bin/env bash
# Starts the SQL Server stand-in (when nothing listens on 127.0.0.1:14330 yet) and the host service under
# mono-service, with the settings that ship with the service.
# Stop them with: kill $(cat /tmp/CabineTRACKHost.lock) $(cat /tmp/CabineTRACK-sql.pid)
set -euo pipefail
cd "$(dirname "$0")"
LOCK=${LOCK:-/tmp/CabineTRACKHost.lock}
DATA=${DATA:-/var/tmp/CabineTRACK-sql}
dotnet build CabineTRACKHostService/src/CabineTRACKHostService.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
dotnet build stubs/Station/Station.vbproj -nologo -v q
if ! (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; then
  dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 14330 "$DATA" CabineTRACKHostService/Database \
    > /tmp/CabineTRACK-sql.log 2>&1 &
  echo $! > /tmp/CabineTRACK-sql.pid
  until grep -q listening /tmp/CabineTRACK-sql.log; do sleep 0.2; done
  echo "SQL Server stand-in on 127.0.0.1,14330; catalogs in $DATA"
fi
# The service reads its settings from the machine-wide application data folder (/usr/share on Mono).
mkdir -p /usr/share/CabineTRACK
cp CabineTRACKHostService/CabineTrackHostSvc.Config.json /usr/share/CabineTRACK/
export MONO_IOMAP=all MONO_EVENTLOG_TYPE=${MONO_EVENTLOG_TYPE:-local:/tmp/CabineTRACK-eventlog}
mono-service -l:"$LOCK" -d:CabineTRACKHostService/src/bin/Debug/net48 CabineTRACKHostService.exe
echo "service started; lock file $LOCK"
