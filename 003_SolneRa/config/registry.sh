#!/usr/bin/env bash
# Writes the registry values that SolneRa reads into Mono's registry folder:
#   HKLM\SOFTWARE\Zag\Tech\TaltaLor\BridgeServer              TraderConfigFolder=FOLDER, ConfigFolder=Main.xml
#   HKLM\SOFTWARE\WOW6432Node\Zag\Tech\TaltaLor\BridgeServer  TraderConfigFolder=FOLDER/TaltaLorBridgeServer.xml, ConfigFolder=Trader.xml
# usage: registry.sh REGISTRY_FOLDER [FOLDER]   (FOLDER defaults to this config folder)
set -eu
registry=$1
folder=$(cd "${2:-$(dirname "$0")}" && pwd)
write() {
  mkdir -p "$registry/LocalMachine/software/$1"
  printf '<values><value name="TraderConfigFolder" type="string">%s</value><value name="ConfigFolder" type="string">%s</value></values>\n' "$2" "$3" > "$registry/LocalMachine/software/$1/values.xml"
}
write zag/tech/taltalor/bridgeserver "$folder" Main.xml
write wow6432node/zag/tech/taltalor/bridgeserver "$folder/TaltaLorBridgeServer.xml" Trader.xml
