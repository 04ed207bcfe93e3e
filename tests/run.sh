#!/usr/bin/env bash
# Builds the library and its tests, then runs every test under Mono and Xvfb in the pt-BR culture
# and prints "N passed, N failed". Extra arguments go to the xunit console runner (-class ...).
set -u
cd "$(dirname "$0")"
dotnet build CadastroDLL.Tests.vbproj -nologo -v q || exit 1
# cConexaoAzureMobile's server name points at this machine, where the tests start the SQL Server stand-in.
grep -q '[[:space:]]servidor\.example$' /etc/hosts || echo "127.0.0.1 servidor.example" >> /etc/hosts
pacotes=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
export LANG=pt_BR.UTF-8
rm -f bin/resultado.xml
xvfb-run -a mono "$pacotes/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  bin/Debug/net48/CadastroDLL.Tests.dll -parallel none -noshadow -xml bin/resultado.xml "$@"
rc=$?
[ -f bin/resultado.xml ] || { echo "0 passed, 1 failed"; exit 1; }
passed=$(grep -o '<assembly [^>]*' bin/resultado.xml | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
failed=$(grep -o '<assembly [^>]*' bin/resultado.xml | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
echo "${passed:-0} passed, ${failed:-0} failed"
[ "${failed:-0}" -eq 0 ] && [ "${passed:-0}" -gt 0 ] && [ $rc -eq 0 ]
