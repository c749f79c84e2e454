#!/usr/bin/env bash
# Starts the settings program (001_Dbasic) in its program folder, by default run/ in this checkout,
# or the folder given as the first argument. A new folder is laid out as an install leaves it: the
# program, its Registry replacement, the device's stand-in programs and script, plgFiles with two
# icon sets, and the icon set installer still in the program folder, so that the first start moves
# it into plgFiles. The registry (MONO_REGISTRY_PATH) and the stand-ins' log (DEVICE_LOG) are kept
# in that folder: registry/ and device.log.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
app=$(mkdir -p "${1:-$top/run}" && cd "${1:-$top/run}" && pwd)
out=$top/001_Dbasic/src/bin/Debug/net48
host=$top/stubs/DevicePrograms
[ -f "$out/b4p.exe" ] && [ -f "$host/bin/Debug/net48/DeviceProgram.exe" ] || dotnet build "$top/All.sln" -v q -nologo
if [ ! -f "$app/b4p.exe" ]; then
  mkdir -p "$app/plgFiles" "$app/registry"
  cp "$host"/plgFiles/*.plg "$app/plgFiles/"
  cp "$host/TitaniumWeather.mscr" "$app/"
  for name in ATPluginInstaller TitaniumWeather CHomeRefresh; do
    cp "$host/bin/Debug/net48/DeviceProgram.exe" "$app/$name.exe"
  done
fi
cp "$out/b4p.exe" "$out/Registry.dll" "$app/"
cd "$app"
export MONO_IOMAP=all MONO_REGISTRY_PATH="$app/registry" DEVICE_LOG="$app/device.log"
exec mono b4p.exe
