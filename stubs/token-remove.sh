#!/bin/bash
# Stand-in for the security token: removing it takes every certificate it put into the user's
# personal store out again.
certmgr -list -c My | grep -A3 "Subject Name:  CN=Jalberex token" | sed -n 's/.*Unique Hash: *//p' |
  while read -r hash; do certmgr -del -c My "$hash" >/dev/null; done
echo "token removed"
