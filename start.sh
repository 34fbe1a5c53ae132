#!/usr/bin/env bash
# Builds the site, starts the SQL Server stand-in (stubs/SqlServer, 127.0.0.1:1433),
# fastcgi-mono-server4 on src/ and nginx on 127.0.0.1:8080, and stays in the foreground;
# Ctrl+C stops them all. "bash start.sh test" runs the tests against them instead, then stops.
set -e
cd "$(dirname "$0")"
root=$PWD
export TEMP6_DB=${TEMP6_DB:-$root/stubs/SqlServer/Temp6.db}
dotnet build src -v q -nologo
dotnet build stubs/SqlServer -v q -nologo
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run; uwsgi_temp_path $run; scgi_temp_path $run;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe 1433 "$TEMP6_DB" src/App_Data/Temp6.sql &
fastcgi-mono-server4 --applications=/:"$root/src" --socket=tcp:127.0.0.1:9000 &
nginx -c "$run/nginx.conf" -g 'daemon off;' &
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/VBWSCrud.asmx && break
    sleep 1
done
echo "VBWSCrud: http://127.0.0.1:8080/VBWSCrud.asmx  example page: http://127.0.0.1:8080/Default.aspx"
if [ "$1" = test ]; then
    dotnet test tests -nologo
else
    wait
fi
