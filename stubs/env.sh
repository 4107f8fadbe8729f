# Settings that point the program at this machine and at the stand-ins of stubs/ (sourced by
# start.sh and tests/run.sh). RUN_DIR holds the machine's registry, DMI data and record.
root="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)"
export RUN_DIR="${RUN_DIR:-/tmp/registration-run}"
export MONO_IOMAP=all
export MONO_BROWSER_ENGINE=webkit
export ALLUSERSPROFILE="$RUN_DIR/allusers"
export MONO_REGISTRY_PATH="$RUN_DIR/registry"
export WMI_DMI_PATH="${WMI_DMI_PATH:-$RUN_DIR/dmi}"
export PATH="$root/stubs/path:$PATH"
export REGSERVER_PORT="${REGSERVER_PORT:-8471}"
mkdir -p "$ALLUSERSPROFILE" "$MONO_REGISTRY_PATH"
