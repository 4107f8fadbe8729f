#!/bin/bash
# Stand-in for the security token: inserting it puts a certificate with its private key into the
# user's personal store (X509Store My), valid from yesterday to DAYS days from now (365 by
# default; a negative number gives one that has expired).
# Usage: token-insert.sh [DAYS]
set -e
days="${1:-365}"
dir="${TOKEN_DIR:-/tmp/registration-token}"
mkdir -p "$dir"
from=$(( days < 0 ? days - 1 : -1 ))
makecert -r -n "CN=Jalberex token" -b "$(date -d "$from days" +%m/%d/%Y)" -e "$(date -d "$days days" +%m/%d/%Y)" \
  -p12 "$dir/token.pfx" token >/dev/null
certmgr -add -c -p token My "$dir/token.pfx" >/dev/null
echo "token inserted"
