#!/bin/sh
# Starts the web stand-in (built with: dotnet build -c Release stubs/WebApi/WebApi.csproj) on
# https://127.0.0.1:${WEBAPI_PORT:-5443}, after make-cert.sh has made its certificate and had Mono
# trust it. Further arguments go to the program (--SqlServer=127.0.0.1,14333 --StateDir=DIR
# --SmtpPort=2525).
here="$(cd "$(dirname "$0")" && pwd)"
"$here/make-cert.sh" >/dev/null || exit 1
exec dotnet "$here/bin/Release/net10.0/WebApi.dll" --urls "https://127.0.0.1:${WEBAPI_PORT:-5443}" \
  --Kestrel:Certificates:Default:Path="$here/certs/server.pem" \
  --Kestrel:Certificates:Default:KeyPath="$here/certs/server.key" "$@"
