#!/usr/bin/env bash
# Builds ZENLARO, its example and the TSA stub, puts a throwaway signing certificate in the current
# user's "My" store (a store of its own, under a fresh XDG_CONFIG_HOME) and runs the tests under
# Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build examples/FirmaTSP/FirmaTSP.vbproj
work=$(mktemp -d)
export XDG_CONFIG_HOME="$work/config" MONO_IOMAP=all Temp="$work"
openssl req -x509 -newkey rsa:2048 -nodes -keyout "$work/clave.pem" -out "$work/cert.pem" -days 30 -subj "/CN=Firmante de Prueba" 2>/dev/null
openssl pkcs12 -export -inkey "$work/clave.pem" -in "$work/cert.pem" -out "$work/cert.pfx" -passout pass:prueba -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
openssl x509 -in "$work/cert.pem" -outform DER -out "$work/cert.cer"
certmgr -importKey -c -p prueba My "$work/cert.pfx" >/dev/null
certmgr -add -c My "$work/cert.cer" >/dev/null
xvfb-run -a dotnet test tests/ZENLARO.Tests.vbproj
