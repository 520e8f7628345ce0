#!/usr/bin/env bash
# Stand-in for what the suite's installers leave on a Windows machine: registry keys (Mono's registry),
# data folders and sample inputs. Run once, as root, before a program or the tests start (README).
set -eu
here=$(cd "$(dirname "$0")/.." && pwd)
reg=/etc/mono/registry/LocalMachine

# regval KEY NAME VALUE [TYPE]: one HKLM value, written as Mono's registry keeps it (key names lower-cased).
regval() {
  local dir="$reg/$(echo "$1" | tr '\\' '/' | tr '[:upper:]' '[:lower:]')" type=${4:-string}
  mkdir -p "$dir"
  [ -f "$dir/values.xml" ] || echo '<values></values>' > "$dir/values.xml"
  python3 - "$dir/values.xml" "$2" "$3" "$type" <<'PY'
import sys, xml.etree.ElementTree as ET
path, name, value, kind = sys.argv[1:]
root = ET.parse(path).getroot()
for v in root.findall('value'):
    if v.get('name') == name:
        root.remove(v)
v = ET.SubElement(root, 'value', name=name, type=kind); v.text = value
ET.ElementTree(root).write(path)
PY
}
