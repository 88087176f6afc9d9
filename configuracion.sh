#!/usr/bin/env bash
# Compila y abre el programa de configuracion bajo Mono en la pantalla actual ($DISPLAY), contra el
# stand-in de Google Drive (stubs/) con la sesion guardada de stubs/Credenciales.
# Uso: bash configuracion.sh    (el ID de la carpeta elegida sale por la salida estandar)
set -euo pipefail
cd "$(dirname "$0")"
dotnet build BackEnd.sln -nologo -v q >&2
bin=BrivitiaServiciosConfiguracion/src/bin/Debug/net48
cp -r stubs/Credenciales "$bin/"
sed -i 's#<value */>#<value>http://127.0.0.1:8790/</value>#' "$bin/BrivitiaServiciosConfiguracion.exe.config"
mono stubs/DriveStub/bin/Debug/net48/DriveStub.exe 8790 >/dev/null & stub=$!
trap 'kill $stub' EXIT
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/8790) 2>/dev/null && break; sleep 0.2; done
mono "$bin/BrivitiaServiciosConfiguracion.exe"
