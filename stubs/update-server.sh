#!/usr/bin/env bash
# Stand-in for the update server's content: lays out the folder DIR that Python's http.server serves
# on 127.0.0.1 (see run.sh): dpx_data.xml, the package zip (firmware files tb1..tb4 and vb1..vb4,
# verinfo.xml and the flashing tool stand-in dprg.exe) and the program zip (the built RenvaLin.exe).
# Usage: update-server.sh DIR [APPVER [RDC VCD ENC]]   (each version defaults to 1)
set -e
here=$(cd "$(dirname "$0")" && pwd)
dir=$1 app=${2:-1} rdc=${3:-1} vcd=${4:-1} enc=${5:-1}
host=http://127.0.0.1:8765
work=$(mktemp -d)
mkdir -p "$dir/pack" "$dir/win" "$work/pack"
for set in tb vb; do
  yes "${set}1" 2>/dev/null | head -c 1024 > "$work/pack/${set}1.epg"
  yes "${set}2" 2>/dev/null | head -c 2048 > "$work/pack/${set}2.epg"
  yes "${set}3" 2>/dev/null | head -c 6144 > "$work/pack/${set}3.epg"
  yes "${set}4" 2>/dev/null | head -c 1024 > "$work/pack/${set}4.epg"
done
cp "$here/dprg/bin/Debug/net48/dprg.exe" "$work/pack/"
echo "<DpxInfo><PackVer><Rdc>$rdc</Rdc><Vcd>$vcd</Vcd><Enc>$enc</Enc></PackVer></DpxInfo>" > "$work/pack/verinfo.xml"
rm -f "$dir/pack/package.zip" "$dir/win/RenvaLin.zip"
python3 -m zipfile -c "$dir/pack/package.zip" "$work"/pack/*
python3 -m zipfile -c "$dir/win/RenvaLin.zip" "$here/../src/bin/Debug/net48/RenvaLin.exe"
rm -r "$work"
cat > "$dir/dpx_data.xml" <<XML
<DpxInfo>
  <Host>$host</Host>
  <Site>$host/</Site>
  <Files><Win>win/RenvaLin.zip</Win><Pack>pack/package.zip</Pack></Files>
  <AppVer><Win>$app</Win></AppVer>
  <PackVer><Rdc>$rdc</Rdc><Vcd>$vcd</Vcd><Enc>$enc</Enc></PackVer>
</DpxInfo>
XML
