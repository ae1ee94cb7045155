#!/bin/sh
# Starts the database stand-in on db/Cottages.sql, the FastCGI server and nginx:
# then open http://127.0.0.1:8080/WebForm1.aspx
cd "$(dirname "$0")"
dotnet stubs/bin/Debug/net10.0/CottagesDb.dll db/Cottages.sql &
fastcgi-mono-server4 /applications=/:src /socket=tcp:127.0.0.1:9000 &
nginx -p "$PWD" -c nginx.conf
