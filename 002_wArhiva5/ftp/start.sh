#!/usr/bin/env bash
# Starts the FTP server the archive's FTP jobs use (Debian's python3-pyftpdlib) on 127.0.0.1,
# unprivileged, with one user, and waits until it answers. Leaves a server already answering
# on the port alone. Env overrides: ARHIVA_FTP_PORT (default 2121), ARHIVA_FTP_DIR (folder served,
# default /tmp/arhiva-ftp), ARHIVA_FTP_USER / ARHIVA_FTP_PASS (default arhiva / arhiva),
# ARHIVA_FTP_PASV (passive ports, default 30000-30100). The program reaches it through its
# settings, e.g. patekaFtp = ftp://127.0.0.1:2121/<folder>/ and VerServer = user:pass@127.0.0.1:2121.
set -u
port=${ARHIVA_FTP_PORT:-2121}
dir=${ARHIVA_FTP_DIR:-/tmp/arhiva-ftp}
user=${ARHIVA_FTP_USER:-arhiva}
pass=${ARHIVA_FTP_PASS:-arhiva}
pasv=${ARHIVA_FTP_PASV:-30000-30100}

answers() { timeout 2 bash -c "exec 3<>/dev/tcp/127.0.0.1/$port && head -c 3 <&3" 2>/dev/null | grep -q 220; }

if answers; then echo "FTP server already answers on 127.0.0.1:$port"; exit 0; fi
/usr/bin/python3 -c 'import pyftpdlib' 2>/dev/null || { echo "python3-pyftpdlib is not installed (apt-get install -y python3-pyftpdlib)"; exit 1; }
mkdir -p "$dir"
nohup /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "$port" -w -d "$dir" -u "$user" -P "$pass" -r "$pasv" \
    >"$dir.log" 2>&1 &
echo $! >"$dir.pid"
for _ in $(seq 1 50); do
    if answers; then echo "FTP server on 127.0.0.1:$port serves $dir (pid $(cat "$dir.pid"))"; exit 0; fi
    sleep 0.2
done
echo "FTP server did not answer on 127.0.0.1:$port; see $dir.log"; exit 1
