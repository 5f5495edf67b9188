#!/bin/bash
# bash site.sh start   builds (build.sh), lays out site/ and serves it on http://127.0.0.1:8080
#                      (nginx in front of fastcgi-mono-server4 on 127.0.0.1:9000; logs in run/)
# bash site.sh stop    stops both
# Needs the Debian packages mono-complete, mono-fastcgi-server4 and nginx-light, and the database samm.
set -e
cd "$(dirname "$0")"
RAIZ=$(pwd)
SITIO=$RAIZ/site
RUN=$RAIZ/run
export MONO_IOMAP=all

# The status code of a GET on the site ("" while nothing answers).
f_estado() {
  exec 3<>/dev/tcp/127.0.0.1/8080 || return 0
  printf 'GET %s HTTP/1.0\r\nHost: 127.0.0.1\r\n\r\n' "$1" >&3
  head -1 <&3 | cut -d' ' -f2
  exec 3<&-
}

s_construir() {
  bash build.sh
}

# site/: web.config, the markup at the paths its class names give (controles_doc_inc_detalle ->
# controles/doc/inc_detalle.ascx), bin/ with every assembly.
s_armar() {
  rm -rf "$SITIO"
  mkdir -p "$SITIO/bin"
  cp sammweb/src/web.config "$SITIO/"
  cp -r sammweb/src/forms sammweb/src/imagenes sammweb/src/scripts "$SITIO/"
  for d in sammweb/src stubs/signin sammcomponentes/src; do
    if [ -d "$d/bin/Debug/net48" ]; then cp "$d"/bin/Debug/net48/*.dll "$SITIO/bin/"; fi
  done
  find sammcomponentes \( -name bin -o -name obj \) -prune -o \( -name '*.aspx' -o -name '*.ascx' \) -print | while read -r f; do
    clase=$(grep -oE 'Inherits="[^"]+"' "$f" | head -1 | cut -d'"' -f2)
    destino=$(echo "${clase##*.}" | sed -E 's#^([^_]+)_([^_]+)_#\1/\2/#')
    mkdir -p "$SITIO/$(dirname "$destino")"
    cp "$f" "$SITIO/$destino.${f##*.}"
  done
}

s_detener() {
  if [ -f "$RUN/nginx.pid" ]; then nginx -p "$RUN" -c "$RUN/nginx.conf" -e "$RUN/nginx-error.log" -s stop 2>/dev/null || true; fi
  if [ -f "$RUN/mono.pid" ]; then kill "$(cat "$RUN/mono.pid")" 2>/dev/null || true; fi
  rm -f "$RUN/mono.pid" "$RUN/nginx.pid"
}

s_iniciar() {
  s_detener
  mkdir -p "$RUN/tmp"
  {
    if [ "$(id -u)" = 0 ]; then echo "user root;"; fi
    cat <<CONF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/tmp/body;
  fastcgi_temp_path $RUN/tmp/fastcgi;
  proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi;
  scgi_temp_path $RUN/tmp/scgi;
  server {
    listen 127.0.0.1:8080;
    root $SITIO;
    charset utf-8;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
  } > "$RUN/nginx.conf"
  nohup fastcgi-mono-server4 /applications=/:"$SITIO" /socket=tcp:127.0.0.1:9000 > "$RUN/mono.log" 2>&1 &
  echo $! > "$RUN/mono.pid"
  nginx -p "$RUN" -c "$RUN/nginx.conf" -e "$RUN/nginx-error.log"
  # The first request to a page compiles its markup: wait for the page that everyone reaches.
  for i in $(seq 1 120); do
    if [ "$(f_estado /forms/gen/maestros.aspx 2>/dev/null)" = 302 ]; then echo "sitio en http://127.0.0.1:8080"; return 0; fi
    sleep 1
  done
  echo "el sitio no responde; ver $RUN/mono.log"
  exit 1
}

case "$1" in
start) s_construir; s_armar; s_iniciar ;;
stop) s_detener ;;
*) echo "uso: bash site.sh start|stop"; exit 2 ;;
esac
