#!/usr/bin/env bash
# Corre el ejemplo de ejemplo/ contra los stand-ins (SMTP, Google Drive, SQL Server) y muestra lo
# que llego a cada uno. Uso: bash ejemplo.sh  (despues de instalar lo que pide pruebas.sh)
set -euo pipefail
cd "$(dirname "$0")"
dotnet build BackEnd.sln -nologo -v q >/dev/null
trabajo=$(mktemp -d)
/usr/bin/python3 -c "import sqlite3,sys; c=sqlite3.connect(sys.argv[1]); c.execute('CREATE TABLE Bases (Nombre TEXT)'); c.executemany('INSERT INTO Bases VALUES (?)', [('Respaldo',), ('Ventas',)]); c.commit()" "$trabajo/respaldo.db"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true' EXIT
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$trabajo/buzon" & pids+=($!)
mono stubs/DriveStub/bin/Debug/net48/DriveStub.exe 8790 > "$trabajo/drive.log" & pids+=($!)
mono stubs/TdsStub/bin/Debug/net48/TdsStub.exe 14330 "$trabajo/respaldo.db" > /dev/null & pids+=($!)
for puerto in 2525 8790 14330; do
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$puerto) 2>/dev/null && break; sleep 0.2; done
done
echo "== El ejemplo:"
(cd ejemplo/bin/Debug/net48 && mono Ejemplo.exe)
echo "== Lo que recibio el stand-in de Google Drive:"
grep -E "guardado" "$trabajo/drive.log"
echo "== El correo que recibio el servidor SMTP:"
cat "$trabajo"/buzon/new/*
