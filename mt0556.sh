#!/usr/bin/env bash
# Sets this Debian machine up for MT0556 (Mono, MariaDB in its Oracle mode, Xvfb, the database of
# db/), builds, and then runs the tests (`./mt0556.sh test`) or starts the program
# (`./mt0556.sh start [command line]`).
set -euo pipefail
cd "$(dirname "$0")"
top=$PWD

need=""
for p in mono-runtime mono-devel libmono-system-windows-forms4.0-cil mariadb-server xvfb xdotool fonts-ipafont-gothic; do
    dpkg -s "$p" >/dev/null 2>&1 || need="$need $p"
done
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi

if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    (mysqld_safe >/dev/null 2>&1 &)
    for i in $(seq 60); do mariadb-admin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS mt0556 CHARACTER SET utf8mb4;
            CREATE USER IF NOT EXISTS 'mt0556'@'localhost' IDENTIFIED BY 'mt0556';
            GRANT ALL ON mt0556.* TO 'mt0556'@'localhost';"
mariadb mt0556 -e "SELECT 1 FROM MSG" >/dev/null 2>&1 || mariadb mt0556 < db/MT0556.sql

export DISPLAY=${DISPLAY:-:99}
if ! xdotool getdisplaygeometry >/dev/null 2>&1; then
    rm -f "/tmp/.X${DISPLAY#:}-lock" "/tmp/.X11-unix/X${DISPLAY#:}"
    (Xvfb "$DISPLAY" -screen 0 1280x1024x24 -noreset >/dev/null 2>&1 &)
    for i in $(seq 30); do xdotool getdisplaygeometry >/dev/null 2>&1 && break; sleep 1; done
fi
export MONO_IOMAP=all

case "${1:-}" in
test)
    dotnet build tests/MT0556.Tests.vbproj -nologo -v q
    out=$top/tests/bin/Debug/net48
    cp -r ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/. "$out/"
    cd "$out" && mono xunit.console.exe MT0556.Tests.dll -noshadow -parallel none
    ;;
start)
    shift
    dotnet build src/MT0556.vbproj -nologo -v q
    cd src/bin/Debug/net48 && exec mono MT0556.exe "$@"
    ;;
*)
    echo "usage: $0 test | start [command line]" >&2
    exit 2
    ;;
esac
