#!/usr/bin/env bash
# Starts RenbeRel with its stand-ins: the databases, the platform API (stubs/plataforma, port 8471), the update
# site (stubs/atualizacao, port 8472, offering version $VERSAO_SITE, default 1.00.000), then the program under
# Xvfb (or on $DISPLAY when one is set). Usage: [VERSAO_SITE=1.01.000] scripts/start.sh
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)
"$top/scripts/services.sh"
dotnet build "$top/RenbeRel.sln" -nologo -v q -clp:ErrorsOnly
bin="$top/001_RenbeRel/src/bin/Debug/net48"
[ -f "$bin/RenbeRel.ini" ] || cp "$top/stubs/erp/RenbeRel.ini" "$bin/RenbeRel.ini"
python3 "$top/stubs/plataforma/servidor.py" --porta 8471 --token token-de-exemplo &
python3 "$top/stubs/atualizacao/servidor.py" --porta 8472 --versao "${VERSAO_SITE:-1.00.000}" &
trap 'kill $(jobs -p) 2>/dev/null' EXIT
cd "$bin"
export MONO_IOMAP=all LANG=pt_BR.UTF-8
if [ -n "${DISPLAY:-}" ]; then mono RenbeRel.exe; else xvfb-run -a -s "-screen 0 1280x800x24" mono RenbeRel.exe; fi
