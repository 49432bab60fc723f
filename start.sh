#!/bin/bash
# Builds the site, starts MariaDB (creating the database when it isn't there) and the web host, and waits until the site answers.
set -e
cd "$(dirname "$0")"
root=$PWD
run=$root/.run
mkdir -p "$run"
dotnet build src/App.vbproj -nologo -v q

if ! mariadb-admin --socket="$run/db/sock" ping >/dev/null 2>&1; then
  [ -d "$run/db/mysql" ] || mariadb-install-db --user=root --datadir="$run/db" >"$run/db-install.log" 2>&1
  mariadbd --user=root --datadir="$run/db" --socket="$run/db/sock" --port=3306 --bind-address=127.0.0.1 >"$run/db.log" 2>&1 &
  until mariadb-admin --socket="$run/db/sock" ping >/dev/null 2>&1; do sleep 1; done
fi
sql="mariadb --socket=$run/db/sock -uroot"
$sql -e "CREATE DATABASE IF NOT EXISTS countstock; CREATE USER IF NOT EXISTS 'countstock'@'localhost' IDENTIFIED BY 'countstock'; GRANT ALL ON countstock.* TO 'countstock'@'localhost';"
if [ -z "$($sql countstock -N -e "SHOW TABLES LIKE 'document'")" ]; then
  $sql countstock < src/db/schema.sql
  $sql countstock < src/db/sample.sql
fi

if ! curl -s -o /dev/null http://127.0.0.1:8080/login.aspx; then
  PATH="$root/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 --applications=/:"$root/src" --socket=tcp:127.0.0.1:9000 >"$run/host.log" 2>&1 &
  mkdir -p "$run/nginx"
  cat >"$run/nginx.conf" <<CONF
pid $run/nginx/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/nginx/body;
  fastcgi_temp_path $run/nginx/fastcgi;
  proxy_temp_path $run/nginx/proxy;
  uwsgi_temp_path $run/nginx/uwsgi;
  scgi_temp_path $run/nginx/scgi;
  server {
    listen 127.0.0.1:8080;
    location / {
      root $root/src;
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nginx -c "$run/nginx.conf"
fi
until [ "$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/login.aspx)" = 200 ]; do sleep 2; done
echo "The site runs: open http://127.0.0.1:8080/login.aspx"
