#!/usr/bin/env bash
# Instala lo que falta, compila, levanta los stand-ins en 127.0.0.1, corre todas las pruebas y
# detiene los stand-ins. Uso: bash pruebas.sh
set -euo pipefail
cd "$(dirname "$0")"
faltan=()
for p in mono-complete xvfb xauth python3-aiosmtpd; do dpkg -s "$p" >/dev/null 2>&1 || faltan+=("$p"); done
if [ ${#faltan[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${faltan[@]}" >/dev/null
fi
dotnet build BackEnd.sln -nologo -v q
trabajo=$(mktemp -d)
export BUZON="$trabajo/buzon"
pids=()
detener() { kill "${pids[@]}" 2>/dev/null || true; }
trap detener EXIT
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$BUZON" & pids+=($!)
mono stubs/DriveStub/bin/Debug/net48/DriveStub.exe 8790 > "$trabajo/drive.log" & pids+=($!)
mono stubs/TdsStub/bin/Debug/net48/TdsStub.exe 14330 "$trabajo/respaldo.db" > "$trabajo/tds.log" & pids+=($!)
for puerto in 2525 8790 14330; do
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$puerto) 2>/dev/null && break; sleep 0.2; done
done
xvfb-run -a dotnet test BackEnd.sln --no-build -nologo
