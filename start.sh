#!/usr/bin/env bash
# Builds the site, creates its database when there is none, and serves it on 127.0.0.1:${PORT:-8080} until stopped.
set -e
cd "$(dirname "$0")"
root=$PWD port=${PORT:-8080} fcgi=$((${PORT:-8080} + 1000))
dotnet build src/App.vbproj -nologo -v q
mkdir -p App_Data
[ -f App_Data/security.db ] || cat src/schema.sql stubs/sampledata.sql | sqlite3 App_Data/security.db
conf=$(mktemp -d)
cat > "$conf/nginx.conf" <<NGINX
daemon off; pid $conf/nginx.pid; error_log stderr;
events {}
http { access_log off; server { listen 127.0.0.1:$port; root $root; location / { fastcgi_pass 127.0.0.1:$fcgi;
  include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } } }
NGINX
fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$fcgi &
nginx -c "$conf/nginx.conf" &
trap 'kill $(jobs -p) 2>/dev/null' EXIT
trap exit INT TERM
echo "Serving http://127.0.0.1:$port/"
wait
