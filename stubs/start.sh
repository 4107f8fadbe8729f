#!/bin/bash
# Builds and starts the registration client as a user would, with the stand-ins of stubs/: the
# installation's registry values, this machine's DMI data (a sample folder is made when none is
# given in WMI_DMI_PATH), the browser engine, IExplore.exe and the registration server, started
# alongside (REGSERVER_STATUS: its refusal status) and stopped after.
set -e
source "$(dirname "$0")/env.sh"
dotnet build "$root/src/Registration.vbproj" -v q -nologo >/dev/null
if [ ! -d "$WMI_DMI_PATH" ]; then
  mkdir -p "$WMI_DMI_PATH"
  echo "Example Computers" > "$WMI_DMI_PATH/sys_vendor"
  echo "Model 2000" > "$WMI_DMI_PATH/product_name"
  echo "SN0001234" > "$WMI_DMI_PATH/product_serial"
  echo "Example Computers" > "$WMI_DMI_PATH/board_vendor"
  echo "Board 2000" > "$WMI_DMI_PATH/board_name"
fi
bash "$root/stubs/install-clip.sh" "http://127.0.0.1:$REGSERVER_PORT"
mono "$root/bin/regserver.exe" "$REGSERVER_PORT" ${REGSERVER_STATUS:-} &
server=$!
trap 'kill $server 2>/dev/null' EXIT
cd "$root/bin"
if [ -n "$DISPLAY" ]; then mono Registration.exe; else xvfb-run -a mono Registration.exe; fi
