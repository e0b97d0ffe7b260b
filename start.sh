#!/usr/bin/env bash
# The start: builds everything, starts the SQL Server stand-in on 127.0.0.1:$PORT with the
# example library (made on first start in $DB), then the Visual Studio stand-in with the add-in
# loaded and example/Document.txt as its document. Without a display it runs under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
PORT=${PORT:-14330}
DB=${DB:-example/CodeLib.db}
dotnet build CodeLibSQLVS.sln -nologo -v q
scripts=()
[ -f "$DB" ] || scripts=(TableName=Snippets src/CodeLibTable.sql TableName=Algorithms src/CodeLibTable.sql example/Example.sql)
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe "$PORT" "$DB" sa sa-pw "${scripts[@]}" &
server=$!
trap 'kill $server' EXIT
until (echo > "/dev/tcp/127.0.0.1/$PORT") 2>/dev/null; do sleep 0.2; done
# Notepad's stand-in, the viewer a stored file falls back to, comes first on PATH.
export PATH="$PWD/stubs/Notepad:$PATH"
run=(mono stubs/VisualStudio/bin/Debug/net48/VisualStudio.exe src/bin/Debug/net48/CodeLibSQLVS.dll example/Document.txt)
if [ -z "${DISPLAY:-}" ]; then xvfb-run -a "${run[@]}"; else "${run[@]}"; fi
