#!/usr/bin/env bash
# Starts, when they are not running, what MITEVIO needs here: MariaDB with database evrak, the FTP
# server and Xvfb. Then "test" builds and runs the tests, "start" builds and starts the service.
set -e
cd "$(dirname "$0")"
export FTP_ROOT=/tmp/mitevio/ftp DISPLAY=:99 LANG=tr_TR.UTF-8 MONO_IOMAP=all
mkdir -p $FTP_ROOT/yedek/sql $FTP_ROOT/yedek/log /tmp/mitevio/local /tmp/mitevio/sqllocal
mariadb-admin ping >/dev/null 2>&1 || service mariadb start
mariadb -e "CREATE DATABASE IF NOT EXISTS evrak; CREATE USER IF NOT EXISTS appuser@localhost IDENTIFIED BY 'YOUR_PASSWORD'; GRANT ALL ON evrak.* TO appuser@localhost"
mariadb evrak < src/evrak.sql
up() { (exec 3<>/dev/tcp/127.0.0.1/55700) 2>/dev/null; }
up || (/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 55700 -w -d $FTP_ROOT -u YOUR_FTP_USER -P YOUR_FTP_PASSWORD >/tmp/mitevio/ftp.log 2>&1 &)
pgrep -x Xvfb >/dev/null || (Xvfb :99 >/dev/null 2>&1 &)
for i in $(seq 50); do up && [ -e /tmp/.X11-unix/X99 ] && break; sleep 0.2; done
case "$1" in
  test) dotnet test tests ;;
  start) dotnet build src && mono-service src/bin/Debug/net48/MITEVIO.exe ;;
esac
