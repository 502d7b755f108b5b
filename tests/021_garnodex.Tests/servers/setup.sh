#!/usr/bin/env bash
# Local servers for the 021 garnodex connector tests (Debian packages: vsftpd, openssh-server,
# apache2 with mod_dav, ssl-cert): FTP/FTPS on 127.0.0.1:21, SFTP on 127.0.0.1:22 and WebDAV on
# http://127.0.0.1:8089 (/dav with Basic auth, /open without). Test account: garnodex / garnodex_test.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
id garnodex >/dev/null 2>&1 || useradd -m -s /bin/bash garnodex
echo 'garnodex:garnodex_test' | chpasswd
# FTP and explicit FTPS (vsftpd, own configuration, in the background)
mkdir -p /var/run/vsftpd/empty
pgrep -f "vsftpd $here/vsftpd.conf" >/dev/null || vsftpd "$here/vsftpd.conf"
# SFTP (sshd with password logins)
mkdir -p /run/sshd
ssh-keygen -A >/dev/null
service ssh start >/dev/null || /usr/sbin/sshd
# WebDAV (apache2 with mod_dav)
mkdir -p /var/lib/garnodex-dav/dav /var/lib/garnodex-dav/open /var/lib/garnodex-dav/lock
chown -R www-data:www-data /var/lib/garnodex-dav
htpasswd -bc /etc/apache2/garnodex.htpasswd garnodex garnodex_test >/dev/null 2>&1
cp "$here/garnodex-dav.conf" /etc/apache2/sites-available/garnodex-dav.conf
a2enmod -q dav dav_fs auth_basic authn_file >/dev/null
a2ensite -q garnodex-dav >/dev/null
service apache2 restart >/dev/null || apache2ctl restart
