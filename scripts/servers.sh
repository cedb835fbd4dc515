#!/usr/bin/env bash
# Local mail and FTP servers for MyEmail and MyFTP (loopback only, run as root).
#   scripts/servers.sh start   SMTP sink (aiosmtpd) on 127.0.0.1:2525, each message saved as a file in
#                              $SRVDIR/maildir/new; vsftpd on 127.0.0.1:2121, anonymous, writable folder
#                              ftp://127.0.0.1:2121/pub/ = $SRVDIR/ftp/pub (passive ports 30000-30099)
#   scripts/servers.sh stop    stops both by their pid files
set -euo pipefail
SRV=${SRVDIR:-/tmp/mydvr-srv}

stop() {
  for f in "$SRV"/smtp.pid "$SRV"/ftp.pid; do
    [ -f "$f" ] || continue
    kill "$(cat "$f")" 2>/dev/null || true
    rm -f "$f"
  done
}

start() {
  stop
  rm -rf "$SRV/maildir" "$SRV/ftp"
  mkdir -p "$SRV"/maildir/{new,cur,tmp} "$SRV/ftp/pub" /var/run/vsftpd/empty
  chmod 755 "$SRV" "$SRV/ftp"; chown ftp:ftp "$SRV/ftp/pub"
  /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$SRV/maildir" \
    >"$SRV/smtp.log" 2>&1 &
  echo $! >"$SRV/smtp.pid"
  cat >"$SRV/vsftpd.conf" <<EOF
listen=YES
listen_address=127.0.0.1
listen_port=2121
background=NO
anonymous_enable=YES
no_anon_password=YES
anon_root=$SRV/ftp
local_enable=NO
write_enable=YES
anon_upload_enable=YES
anon_mkdir_write_enable=YES
anon_other_write_enable=YES
anon_umask=022
pasv_enable=YES
pasv_address=127.0.0.1
pasv_min_port=30000
pasv_max_port=30099
connect_from_port_20=NO
seccomp_sandbox=NO
isolate=NO
isolate_network=NO
xferlog_enable=NO
vsftpd_log_file=$SRV/vsftpd.log
EOF
  /usr/sbin/vsftpd "$SRV/vsftpd.conf" >"$SRV/ftp.log" 2>&1 &
  echo $! >"$SRV/ftp.pid"
  for _ in $(seq 40); do
    (exec 3<>/dev/tcp/127.0.0.1/2525 && exec 4<>/dev/tcp/127.0.0.1/2121) 2>/dev/null && break
    sleep 0.25
  done
  (exec 3<>/dev/tcp/127.0.0.1/2525 && exec 4<>/dev/tcp/127.0.0.1/2121) 2>/dev/null \
    || { cat "$SRV"/smtp.log "$SRV"/ftp.log >&2; stop; exit 1; }
  echo "SMTP 127.0.0.1:2525 -> $SRV/maildir/new; FTP ftp://127.0.0.1:2121/pub/ -> $SRV/ftp/pub"
}

case "${1:-}" in
  start) start ;;
  stop) stop ;;
  *) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
