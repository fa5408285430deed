#!/usr/bin/env bash
# Installs what the build, the tests and the program need on a Debian machine (run as root).
set -e
export DEBIAN_FRONTEND=noninteractive
apt-get update
apt-get install -y mono-complete xvfb x11-utils openbox fonts-noto-cjk fonts-wqy-zenhei fonts-ipafont-gothic xdg-utils procps \
  cups printer-driver-cups-pdf sqlite3 busybox locales imagemagick poppler-utils xdotool
sed -i 's/^# *ja_JP.UTF-8 UTF-8/ja_JP.UTF-8 UTF-8/' /etc/locale.gen
locale-gen
