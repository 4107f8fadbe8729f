#!/bin/bash
# Stand-in for the CLIP installation: writes the installation's values into the registry that
# Mono keeps under $MONO_REGISTRY_PATH (HKLM\SOFTWARE\OBBEMEX SA\CLIP\4.00).
# Usage: install-clip.sh [REGISTRATION_SERVER_URL]   (CLIP_LANG sets the language, FR by default)
set -e
: "${MONO_REGISTRY_PATH:?MONO_REGISTRY_PATH must name the registry folder}"
key="$MONO_REGISTRY_PATH/LocalMachine/software/obbemex sa/clip/4.00"
mkdir -p "$key"
{
  echo '<values>'
  echo "<value name=\"langue\" type=\"string\">${CLIP_LANG:-FR}</value>"
  echo "<value name=\"InstallDate\" type=\"string\">$(date +%d-%m-%Y)</value>"
  echo '<value name="InstallMethod" type="string">DVD</value>'
  echo '<value name="CLIPVersion" type="string">4.00</value>'
  echo '<value name="IPN" type="string">IPN-0001</value>'
  [ -n "$CLIP_MAX_LAUNCH" ] && echo "<value name=\"maxNbLaunch\" type=\"int\">$CLIP_MAX_LAUNCH</value>"
  [ -n "$1" ] && echo "<value name=\"regServerURL\" type=\"string\">$1</value>"
  echo '</values>'
} > "$key/values.xml"
