#!/bin/bash
# Builds and starts the site at http://127.0.0.1:8088/default.aspx: the SQL Server stand-in,
# the FastCGI server and nginx, until stopped.
set -e
cd "$(dirname "$0")"
dotnet build -v q -nologo src/App.vbproj
dotnet build -v q -nologo stubs/SqlServer/SqlServer.vbproj
mkdir -p .nginx/tmp
trap 'kill $(jobs -p) 2>/dev/null' EXIT
trap exit INT TERM
dotnet stubs/SqlServer/bin/SqlServer.dll src/web.config src/App_Data/schema.sql &
fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9091 &
nginx -p "$PWD/.nginx" -c "$PWD/nginx.conf" -e stderr &
wait
