#!/bin/bash
# The README's test command: installs Mono, Xvfb and MariaDB from Debian's packages, starts a
# private MariaDB on 127.0.0.1:3307, builds everything and runs the tests under Xvfb.
set -e
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v mariadbd >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb mariadb-server
fi
DADOS=/tmp/importar-mariadb
if ! mariadb-admin -S $DADOS/sock -u root ping >/dev/null 2>&1; then
  rm -rf $DADOS && mkdir -p $DADOS
  mariadb-install-db --user=root --datadir=$DADOS/data >$DADOS/install.log
  mariadbd --user=root --datadir=$DADOS/data --socket=$DADOS/sock --port=3307 --bind-address=127.0.0.1 >$DADOS/log 2>&1 &
  for i in $(seq 60); do mariadb-admin -S $DADOS/sock -u root ping >/dev/null 2>&1 && break; sleep 1; done
  mariadb -S $DADOS/sock -u root -e "CREATE USER IF NOT EXISTS 'importar'@'127.0.0.1' IDENTIFIED BY 'importar'; GRANT ALL ON *.* TO 'importar'@'127.0.0.1';"
fi
export LANG=pt_PT.UTF-8 MONO_IOMAP=all IMPORTAR_SERVIDOR=127.0.0.1,3307
xvfb-run -a dotnet test tests
