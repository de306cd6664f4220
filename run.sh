#!/usr/bin/env bash
# Starts the report page: MariaDB with the pos database, the build of src, fastcgi-mono-server4 on
# 127.0.0.1:9000 and nginx on 127.0.0.1:8080 passing every request to it. Returns once the page
# answers. ./run.sh [extra.sql ...] loads the extra SQL files after the schema. It can be run again.
set -e
cd "$(dirname "$0")"
root=$PWD
run=$root/.run
mkdir -p "$run"

pgrep -x mariadbd >/dev/null || service mariadb start
mysql -e "CREATE DATABASE IF NOT EXISTS pos; CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';"
for sql in src/App_Data/schema.sql "$@"; do mysql pos < "$sql"; done

dotnet build src -nologo -v q

pkill -f fastcgi-mono-server4 || true
nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &

cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
[ -f "$run/nginx.pid" ] && nginx -c "$run/nginx.conf" -s stop 2>/dev/null && sleep 1 || true
nginx -c "$run/nginx.conf"

page="http://127.0.0.1:8080/Reports_Reportcompare_Viewdetail.aspx?TransactionID=0&ComputerID=0&ShopID=0"
for i in $(seq 60); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' "$page")" = 200 ] && echo "The page answers at http://127.0.0.1:8080/Reports_Reportcompare_Viewdetail.aspx" && exit 0
    sleep 2
done
echo "The page did not answer; see $run/fastcgi.log" >&2
exit 1
