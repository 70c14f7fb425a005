#!/usr/bin/env bash
# Starts the site at http://127.0.0.1:8080/: the SQL Server stand-in on 127.0.0.1:1433,
# fastcgi-mono-server4 on 127.0.0.1:9000 and nginx in front. Runs in the foreground; Ctrl-C, or
# the end of any of the three, stops them all. Build first (see README).
here=$(cd "$(dirname "$0")" && pwd)
run=$here/run
mkdir -p "$run/C:/WGRLog" "$run/nginx"
# MONO_IOMAP turns single backslashes into slashes but keeps the case, and FileInfo does not map
# paths at all: the code's other spellings of C:\WGRLog, and the names of the files it writes there
# with doubled backslashes, are links to the same folder and files.
ln -sfn C: "$run/c:"
ln -sfn WGRLog "$run/C:/wgrlog"
ln -sfn WGRLog "$run/C:/WGRlog"
touch "$run/C:/WGRLog/default.aspx" "$run/C:/WGRLog/Nodeconfiguration.xls"
ln -f "$run/C:/WGRLog/default.aspx" "$run/"'c:\\wgrlog\\default.aspx'
ln -f "$run/C:/WGRLog/Nodeconfiguration.xls" "$run/"'c:\\WGRlog\\Nodeconfiguration.xls'
[ -d "$run/registry" ] || cp -r "$here/settings" "$run/registry"
export MONO_IOMAP=all MONO_REGISTRY_PATH=$run/registry
cd "$run"
dotnet "$here/stubs/SqlServer/bin/SqlServer.dll" 1433 "$run/WGRData.db" "$here/db/WGRData.sql" &
fastcgi-mono-server4 /applications=/:"$here/src" /socket=tcp:127.0.0.1:9000 &
nginx -p "$here/" -c nginx.conf -e run/nginx-error.log -g "daemon off;" &
trap 'kill $(jobs -p) 2>/dev/null; wait' EXIT INT TERM
wait -n
