#!/usr/bin/env bash
# Starts MelriVex against the SQL Server stand-in (stubs/SqlServer) and its demo database.
set -e
cd "$(dirname "$0")"
PORT=${MELRIVEX_PORT:-14330}
DATA=${MELRIVEX_DATA:-$HOME/.melrivex}
dotnet build -v q src/MelriVex.vbproj
dotnet build -v q stubs/SqlServer/SqlServerStandIn.vbproj
# The settings, written once and encoded as modRegistry encodes them.
KEY=$HOME/.mono/registry/CurrentUser/software/seltavo/supplylogic
enc() {
    local f='ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz .1234567890/\:^!*-%$#'
    local t='123456789ASDFGHJKLZXCVBNMQzxcvbnmasdfghjklqwertyuiopWERTYUIOP!@#$%^()-=+|`'
    local s=$1 o= c k i
    for ((i = 0; i < ${#s}; i++)); do
        c=${s:i:1}; k=${f%%"$c"*}
        if [ ${#k} -lt ${#f} ]; then o+=${t:${#k}:1}; else o+=$c; fi
    done
    printf '%s' "$o"
}
if [ ! -f "$KEY/values.xml" ]; then
    mkdir -p "$KEY"
    { echo "<values>"
      for nv in "DBServerName=127.0.0.1,$PORT" "DatabaseName=Demo" "TrustedCnn=False"; do
          printf '<value name="%s"\ntype="string">%s</value>\n' "$(enc "${nv%%=*}")" "$(enc "${nv#*=}")"
      done
      echo "</values>"; } > "$KEY/values.xml"
fi
mkdir -p "$DATA"
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll "$PORT" "$DATA" stubs/SqlServer/demo-data.sql > "$DATA/stand-in.log" 2>&1 &
SERVER=$!
trap 'kill $SERVER 2>/dev/null' EXIT
until grep -q listening "$DATA/stand-in.log"; do kill -0 $SERVER; sleep 0.2; done
MONO_IOMAP=all mono src/bin/Debug/net48/MelriVex.exe
