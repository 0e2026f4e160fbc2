#!/bin/sh
# Ejemplo: compila el programa, prepara una carpeta de trabajo con LAYOUT02.mdb, config.ini, la base
# de datos y la plantilla, combina la clave dada (PEDIDO o SALUDO) y muestra el documento combinado.
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q
rm -rf bin/trabajo
mkdir -p bin/trabajo/plantillas bin/trabajo/procesados
cp pedido.doc bin/trabajo/plantillas/
cp ../src/config.ini 'bin/trabajo/C:\SYSTEMDOC\LAYOUT02\config.ini'
cat ../src/LAYOUT02.sql layout02.sql | sqlite3 'bin/trabajo/C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb'
sqlite3 'bin/trabajo/C:\SYSTEMDOC\LAYOUT02\bdatos.mdb' < bdatos.sql
cd bin/trabajo
PATH="$(cd ../../../stubs && pwd):$PATH" xvfb-run -a mono ../Debug/net48/Ejemplo.exe "$1"
# explorer.exe corre aparte: se le da un momento para listar la carpeta.
sleep 1
cat procesados/*.doc
