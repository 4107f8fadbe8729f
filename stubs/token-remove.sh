#!/bin/bash
# Stand-in for the security token: removing it takes its certificate out of the user's store.
dir="${TOKEN_DIR:-/tmp/registration-token}"
[ -f "$dir/token.crt" ] || exit 0
hash=$(openssl x509 -in "$dir/token.crt" -noout -fingerprint -sha1 | sed 's/.*=//; s/://g')
certmgr -del -c My "$hash" >/dev/null
rm -f "$dir"/token.*
echo "token removed"
