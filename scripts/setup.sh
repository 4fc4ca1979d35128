#!/bin/bash
# Installs and starts what DrataNor needs: Mono, Xvfb, MariaDB with its schemas, and CUPS with
# the cups-pdf printer as the default. It can run twice.
set -e
cd "$(dirname "$0")/.."

missing=""
for package in mono-complete xvfb mariadb-server cups printer-driver-cups-pdf; do
    dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi

# MariaDB, with root logging in over TCP with an empty password
if ! mysqladmin ping --silent 2>/dev/null; then
    service mariadb start
fi
mysql -uroot -e "ALTER USER root@localhost IDENTIFIED VIA mysql_native_password USING PASSWORD('')"
for schema in db/*.sql; do
    [ -e "$schema" ] && mysql -uroot < "$schema"
done

# CUPS with a PDF printer, so print previews have a printer
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 1 20); do lpstat -r >/dev/null 2>&1 && break; sleep 0.5; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF

# The X display the windows open on
if ! pgrep -f "Xvfb :99" >/dev/null; then
    setsid Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
    sleep 1
fi
