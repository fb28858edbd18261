#!/usr/bin/env bash
# Stand-in for the SAP GUI installation that RS_PREC_LAUNCH_EXCEL and RS_PREC_PRECALCULATE check:
# places sapfront.dll (product version 7200) in FOLDER/SapGui and records FOLDER as the value
# SAPDestDir of HKLM\SOFTWARE\SAP\SAP Shared in Mono's registry (MONO_REGISTRY_PATH, else
# /etc/mono/registry). Usage: install.sh [FOLDER], by default stubs/sapgui/bin/install.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
folder="${1:-$here/bin/install}"
dotnet build "$here/sapfront.vbproj" -c Release -o "$folder/SapGui" >/dev/null
key="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/sap/sap shared"
mkdir -p "$key"
printf '<values>\n<value name="SAPDestDir" type="string">%s</value>\n</values>\n' "$folder" > "$key/values.xml"
