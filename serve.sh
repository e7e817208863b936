#!/usr/bin/env bash
# Starts the site on 127.0.0.1:${PORT:-8080}: Mono's FastCGI server with the six applications and
# nginx in front of it. Runs in the foreground; both servers stop when it ends.
set -eu
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fastcgi_port=${FASTCGI_PORT:-$((port + 1))}
run=$(mktemp -d)
chmod 755 "$run"
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM

cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log stderr;
events {}
http {
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  scgi_temp_path $run/scgi;
  uwsgi_temp_path $run/uwsgi;
  server {
    listen 127.0.0.1:$port;
    root $root;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fastcgi_port;
    }
  }
}
CONF

apps=/postalGuidedom2:$root/001_postalGuidedom2
apps+=,/postalGuidedom22:$root/002_postalGuidedom22
apps+=,/postalGuideDataGridXPath2:$root/004_postalGuideDataGridXPath2
apps+=,/postalGuideDataList:$root/005_postalGuideDataList
apps+=,/netMenu2003:$root/006_netMenu2003
apps+=,/postalGuideDataGriddom3:$root/007_postalGuideDataGriddom3
fastcgi-mono-server4 /applications=$apps /socket=tcp:127.0.0.1:$fastcgi_port &
nginx -p "$run" -c "$run/nginx.conf" &
wait -n
