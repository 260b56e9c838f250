#!/usr/bin/env bash
# Builds everything (native stand-ins in stubs/ first, then All.sln) and runs every test project of All.sln
# under Mono inside Xvfb, in one process, in the Japanese culture with the Windows UI fonts' stand-in stubs/fonts.conf;
# ends with "N passed, N failed" and a non-zero exit on any failure.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=ja_JP.UTF-8 FONTCONFIG_FILE="$PWD/stubs/fonts.conf"
for mk in stubs/*/Makefile; do
	[ -f "$mk" ] || continue
	make -s -C "$(dirname "$mk")" || exit 1
done
dotnet build All.sln -nologo -v q -clp:ErrorsOnly || exit 1
dlls=()
for p in $(dotnet sln All.sln list | tr '\\' '/' | grep '^tests/'); do
	n=$(basename "${p%.*}")
	dlls+=("$(dirname "$p")/bin/Debug/net48/$n.dll")
done
[ ${#dlls[@]} -gt 0 ] || { echo "no test project"; exit 1; }
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: *//')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
rm -f results.xml
timeout 1500 xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "${dlls[@]}" -parallel none -noshadow -xml results.xml
rc=$?
python3 - <<'PY' || rc=1
import sys, xml.etree.ElementTree as ET
a = ET.parse("results.xml").getroot().findall("assembly")
p = sum(int(x.get("passed", 0)) for x in a)
f = sum(int(x.get("failed", 0)) + int(x.get("errors", 0)) for x in a)
print(f"{p} passed, {f} failed")
sys.exit(1 if f or not p else 0)
PY
exit $rc
