#!/bin/bash
# Starts the site: installs the missing Debian packages, starts MariaDB and loads the schemas,
# builds, lays out the site in site/ and serves it with fastcgi-mono-server4 behind nginx.
set -e
cd "$(dirname "$0")"
SITE=$PWD/site RUN=$PWD/run
PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9000}
export MONO_IOMAP=all

missing=""
for p in mono-devel mono-fastcgi-server4 nginx-light mariadb-server; do
  dpkg -s $p >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi
if ! mysqladmin ping >/dev/null 2>&1; then
  service mariadb start >/dev/null || service mysql start >/dev/null
fi
mysql < stubs/host/host.sql
for f in *.SqlDataProvider/*.sql; do [ -e "$f" ] && mysql qualaria < "$f"; done

dotnet build QualaRia.slnx -c Release -v q -nologo

# The site: bin/ with the DLLs, the host files at the root, each module's markup in its folder.
rm -rf "$SITE" && mkdir -p "$SITE/bin" "$RUN/tmp"
find . -path ./site -prune -o -path '*/bin/Release/net48/*' -name '*.dll' -not -path './*.Tests/*' -print | xargs -I{} cp {} "$SITE/bin"
cp stubs/host/*.aspx stubs/host/web.config TestPage/Test.aspx "$SITE/"
sed -i "s/:8080\//:$PORT\//" "$SITE/web.config"
layout() { # layout SRC MODULE: the markup and resources of a module
  mkdir -p "$SITE/DesktopModules/WnsModules/$2"
  (cd "$1" && find . -name '*.as?x' -o -name '*.resx' | xargs cp --parents -t "$SITE/DesktopModules/WnsModules/$2")
}
layout QualaRia.Modules.FeedHandler FeedHandler
layout QualaRia.Modules.Twitter Twitter
mkdir -p "$SITE/App_Data" && cp stubs/TwitterSearch/tweets.xml "$SITE/App_Data/"
cp stubs/TwitterSearch/TwitterSearch.ashx "$SITE/"

# Serve: fastcgi-mono-server4 runs the site, nginx on 127.0.0.1:$PORT passes it every request.
[ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
[ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$FCGI_PORT \
  /logfile="$RUN/fastcgi.log" /printlog=true > "$RUN/fastcgi.out" 2>&1 &
echo $! > "$RUN/fastcgi.pid"
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/tmp; fastcgi_temp_path $RUN/tmp; proxy_temp_path $RUN/tmp;
  uwsgi_temp_path $RUN/tmp; scgi_temp_path $RUN/tmp;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
nginx -c "$RUN/nginx.conf"

URL=http://localhost:$PORT
for i in $(seq 1 120); do
  curl -sf -o /dev/null "$URL/Test.aspx" && break
  sleep 1
done
curl -sf -o /dev/null "$URL/Test.aspx" || { echo "the site did not start: see $RUN/"; exit 1; }
echo "Site: $URL/Test.aspx
Host page: $URL/Default.aspx?tabid=1
FeedHandler: $URL/DesktopModules/WnsModules/FeedHandler/Feed.ashx?fid=F&mid=M
  $URL/Default.aspx?tabid=1&mid=2&ctl=EditRule&FeedId=F[&RuleId=R]
Twitter: $URL/Default.aspx?tabid=1&mid=1&ctl=Edit
  $URL/DesktopModules/WnsModules/Twitter/search.ashx?st=...&as=...
  $URL/DesktopModules/WnsModules/Twitter/settings.ashx?tmid=1&mid=1&jh=false&juihu=&juit=ui-lightness&sg=false&trr=60&tst=...
  $URL/DesktopModules/WnsModules/Twitter/SearchHistory.ashx?st=...&ac=save|get&mid=1&uid=1"
