#!/usr/bin/env bash
# Serves the built web folder (build/Web) on 127.0.0.1: nginx passes every request by FastCGI to
# Debian's fastcgi-mono-server4. "bash 003_SSWI2/host.sh" runs until Ctrl-C; "... host.sh stop"
# stops a host started elsewhere. SSWI_PORT (default 8080) and SSWI_FASTCGI_PORT (default 9000)
# set the ports, SSWI_WEB another web folder (its parent holds SSWIConfig.xml).
set -u
root=$(cd "$(dirname "$0")/.." && pwd)
web=${SSWI_WEB:-$root/build/Web}
run="$(dirname "$web")/host"
port=${SSWI_PORT:-8080}
fcgi=${SSWI_FASTCGI_PORT:-9000}

stop() {
  [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null
  [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null
  rm -f "$run/nginx.pid" "$run/fastcgi.pid"
}
if [ "${1:-}" = "stop" ]; then stop; exit 0; fi

[ -d "$web/bin" ] || { echo "build first: dotnet build SSWI.slnx" >&2; exit 1; }
mkdir -p "$run"
cat > "$run/nginx.conf" <<CONF
$( [ "$(id -u)" = 0 ] && echo "user root;" )
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run/client_body;
  fastcgi_temp_path $run/fastcgi_temp;
  proxy_temp_path $run/proxy_temp;
  uwsgi_temp_path $run/uwsgi_temp;
  scgi_temp_path $run/scgi_temp;
  client_max_body_size 100m;
  server {
    listen 127.0.0.1:$port;
    root $web;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_index Default.aspx;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
trap 'stop; exit 0' INT TERM
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$web" /socket=tcp:127.0.0.1:$fcgi > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -c "$run/nginx.conf" || { stop; exit 1; }
echo "SSWI API on http://127.0.0.1:$port/api.aspx (Ctrl-C stops it)"
wait "$(cat "$run/fastcgi.pid")"
stop
