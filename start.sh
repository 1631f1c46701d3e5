#!/usr/bin/env bash
# Starts NORLEBEX under the current X display, with the stand-ins of the outside services (README, stubs/).
set -e
cd "$(dirname "$0")"
dotnet build src/NORLEBEX.vbproj
for p in UltimaVersioneDASM SmtpServer vbnc; do dotnet build stubs/$p/$p.vbproj; done
grep -q pop.impresasemplice.it /etc/hosts || echo '127.0.0.1 pop.impresasemplice.it' >> /etc/hosts
mkdir -p posta
mono stubs/UltimaVersioneDASM/bin/Debug/net48/UltimaVersioneDASM.exe "${ULTIMA_VERSIONE:-06.00.01}" 8089 & ws=$!
mono stubs/SmtpServer/bin/Debug/net48/SmtpServer.exe "$PWD/posta" 25 & smtp=$!
trap 'kill $ws $smtp 2>/dev/null' EXIT
export PATH="$PWD/stubs/vbnc/bin/Debug/net48:$PATH" http_proxy=http://127.0.0.1:8089 MONO_IOMAP=all LANG=it_IT.UTF-8
cd src/bin/Debug/net48 && mono NORLEBEX.exe
