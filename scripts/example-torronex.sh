#!/usr/bin/env bash
# Runs the Torronex library's example: CUPS queue and the Dominio stand-in up, then the example under Xvfb;
# the receipt's PDF lands in ~/PDF and the vendor DLL stand-ins write to impressora.txt beside the example.
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
"$top/scripts/services.sh"
dotnet build "$top/examples/TorronexExemplo" -nologo -v q -clp:ErrorsOnly
/usr/bin/python3 "$top/stubs/dominio/servidor.py" --porta 8473 &
trap 'kill $(jobs -p) 2>/dev/null' EXIT
sleep 1
cd "$top/examples/TorronexExemplo/bin/Debug/net48"
rm -f impressora.txt
MONO_IOMAP=all LANG=pt_BR.UTF-8 xvfb-run -a mono TorronexExemplo.exe http://127.0.0.1:8473
cat impressora.txt
