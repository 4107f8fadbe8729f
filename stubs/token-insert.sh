#!/bin/bash
# Stand-in for the security token: inserting it puts a certificate with its private key, valid
# from now for DAYS days (365 by default), into the user's personal store (X509Store My).
# Usage: token-insert.sh [DAYS]
set -e
dir="${TOKEN_DIR:-/tmp/registration-token}"
mkdir -p "$dir"
openssl req -x509 -newkey rsa:2048 -nodes -days "${1:-365}" -subj "/CN=Jalberex token" \
  -keyout "$dir/token.key" -out "$dir/token.crt" 2>/dev/null
openssl pkcs12 -export -in "$dir/token.crt" -inkey "$dir/token.key" -out "$dir/token.pfx" -passout pass:token \
  -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
certmgr -add -c -p token My "$dir/token.pfx" >/dev/null
echo "token inserted"
