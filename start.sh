#!/bin/bash
# Starts the program under Mono (under Xvfb where there is no screen): first the stand-in of the
# activation service, then a new database made from the shipped schema where none exists, with the
# PDF templates in Modelli/Pagine beside it.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export TEMP="${TEMP:-/tmp}"   # the printing writes its page files under %TEMP%
mkdir -p ~/Desktop            # the prints and the formal-check log go on the Desktop
EXE=003_Spesometro2017/src/bin/Debug/net48/Spesometro2017.exe
[ -f "$EXE" ] || dotnet build Spesometro2017.sln
mono stubs/ServizioAttivazioni/bin/Debug/net48/ServizioAttivazioni.exe & SERVICE=$!
trap 'kill $SERVICE 2>/dev/null' EXIT
DB=$(python3 - <<'PY'
import glob, os, re
f = glob.glob(os.path.expanduser("~/.mono/registry/CurrentUser/software/vb and vba program settings/spesometro2017/costanti/values.xml"))
m = f and re.search(r'name="Connessione"\s+type="string">([^<]+)<', open(f[0]).read())
print((m.group(1) if m else "/usr/share/ZallaFen/Spesometro2017/Dati2017.mdb").replace("\\", "/"))
PY
)
if [ ! -f "$DB" ]; then
    mkdir -p "$(dirname "$DB")"
    python3 -c "import sqlite3,sys; sqlite3.connect(sys.argv[1]).executescript(open(sys.argv[2]).read())" \
        "$DB" 003_Spesometro2017/src/Dati2017.sql
fi
mkdir -p "$(dirname "$DB")/Modelli/Pagine"
cp -n 001_DllModello2017/Modelli/Pagine/*.pdf "$(dirname "$DB")/Modelli/Pagine/"
if [ -n "${DISPLAY:-}" ]; then mono "$EXE"; else xvfb-run -a mono "$EXE"; fi
