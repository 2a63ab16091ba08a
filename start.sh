#!/usr/bin/env bash
# Starts the program: builds what is missing, starts the stand-in server on 127.0.0.1 (port $PORT,
# 7833 by default; data folder $DATA, ./data by default), puts the engine stand-in where Mono finds
# it, and runs the example host under the current DISPLAY, else under xvfb-run. The host reads its
# calls from standard input. Argument: the control's MinVersion (0 by default).
set -u
cd "$(dirname "$0")"
port=${PORT:-7833}
data=${DATA:-$PWD/data}
for f in ControlHost.exe ImageProWebViewer.dll StandInServer.exe libimagepro.so; do
  [ -f "bin/$f" ] || { dotnet build ImageProWebViewer.slnx -nologo -v q >&2 || exit 1; break; }
done
mkdir -p "$data/update"
export LD_LIBRARY_PATH="$PWD/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" no_proxy=127.0.0.1,localhost NO_PROXY=127.0.0.1,localhost
unset http_proxy HTTP_PROXY
mono bin/StandInServer.exe "$port" "$data" >&2 &
server=$!
trap 'kill $server' EXIT
until (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
url="http://127.0.0.1:$port/"
run=()
[ -n "${DISPLAY:-}" ] || run=(xvfb-run -a -s "-screen 0 1280x1024x24")
"${run[@]}" mono bin/ControlHost.exe "${url}wado" "${url}update/" "${1:-0}"
