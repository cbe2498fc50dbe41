#!/bin/sh
# Setup of the Renvonix CAD program stand-in (stands for its installer's registry entry): writes the key
# HKLM\SOFTWARE\Renvonix, Inc.\Renvonix Design\28.0.0.0 with HomeDirectory = this folder in Mono's
# file-based registry (/etc/mono/registry, or $MONO_REGISTRY_PATH when set). "setup.sh remove" deletes it.
key="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/renvonix, inc."
if [ "$1" = remove ]; then rm -rf "$key"; exit; fi
mkdir -p "$key/renvonix design/28.0.0.0" || exit 1
printf '<values>\n<value name="HomeDirectory"\ntype="string">%s/</value>\n</values>\n' "$(cd "$(dirname "$0")" && pwd)" \
  > "$key/renvonix design/28.0.0.0/values.xml"
