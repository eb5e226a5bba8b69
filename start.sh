#!/usr/bin/env bash
# Starts the program: nginx in front of fastcgi-mono-server4, both on
# 127.0.0.1, serving WebSuite at /, the Report Center at /ReportCenter/ and the administration
# site at /Admin/ (the paths the code links to).
#
#   ./start.sh [start]   build if needed, create what is missing, start, print the URL
#   ./start.sh stop      stop what ./start.sh started
#   ./start.sh status    say whether it runs
#
# PORT (default 8080) sets the port; BUILD=0 skips the build. Logs, pids and the generated nginx
# configuration are in run/. SITES (default: this folder) names the folder that holds the three
# site folders (<part>/site) and RUN (default: run/) the folder for logs and pids: the tests serve a
# copy of the sites with a company file and settings of their own (tests/LoginSiteTests.vb).
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
SITES=${SITES:-$ROOT}
RUN=${RUN:-$ROOT/run}
PORT=${PORT:-8080}
WS=$SITES/004_WebSuite/site
RC=$SITES/005_GaltaRo/site
AD=$SITES/002_WebSuiteAdmin/site
SCHEMA=$WS/App_Data/schema.sql
DB=$WS/App_Data/Company.mdb
INI=$WS/Setting/BQWEBIS2015.ini
SOCK=$RUN/fastcgi.sock
export MONO_IOMAP=all
# Mono takes the culture from LANG: under C it is the invariant culture, whose name is empty (the
# Report Center's hand-over refuses an empty currentCulture); the server runs in a US culture.
export LANG=en_US.UTF-8

alive() { [ -f "$1" ] && kill -0 "$(cat "$1")" 2>/dev/null; }

stop() {
  if alive "$RUN/nginx.pid"; then kill "$(cat "$RUN/nginx.pid")"; fi
  if alive "$RUN/fastcgi.pid"; then kill "$(cat "$RUN/fastcgi.pid")"; fi
  rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid" "$RUN/port" "$SOCK"
  echo "stopped"
}

build() {
  [ "${BUILD:-}" = 0 ] && return
  local dll=$WS/bin/WebSuite.dll
  if [ ! -f "$dll" ] || [ -n "$(find "$ROOT"/00*/src "$ROOT/stubs" "$ROOT/Directory.Build.props" \( -name '*.vb' \
       -o -name '*.vbproj' -o -name '*.c' -o -name '*.props' \) -newer "$dll" -print -quit)" ]; then
    echo "building..."
    dotnet build "$ROOT/WebSuite.slnx" -nologo -v q >"$RUN/build.log" 2>&1 || { tail -20 "$RUN/build.log"; exit 1; }
  fi
}

# The company database: a SQLite file made from the schema that ships with WebSuite.
database() {
  [ -f "$DB" ] && return
  [ -f "$SCHEMA" ] || { echo "no schema at $SCHEMA: cannot create the company database"; exit 1; }
  rm -f "$DB.new"
  sqlite3 -bail "$DB.new" <"$SCHEMA"
  # The Report Center's system reports, from the master data that a new company takes
  # (frmNewdatabase's gp_ImportReportList): the administration site's Setting/Activity.cdb.
  sqlite3 -bail -cmd "ATTACH '$AD/Setting/Activity.cdb' AS m" "$DB.new" <"$AD/Setting/ImportReportList.sql"
  # A write-ahead log left by an earlier file of that name would be taken for this one's.
  rm -f "$DB-wal" "$DB-shm"
  mv "$DB.new" "$DB"
  echo "created the company database $DB"
}

# The settings file at the path gp_InitializeSettingsFilePath builds, with what the start-up
# options page writes for a JET company file (frmStartupOptions), and the LogEvents flag that the
# new-database page writes beside them (GlobalSettings reads it): the product code and the
# database password are kept encrypted by the program's own mdlEncryption.DoEncrypt. The password
# is the one frmNewdatabase gives a JET company file (admin): mdlOptimize opens the file through
# DAO to rebuild its saved queries only when it has the password. The report and invoice layout
# folders are the ones WebSuite's start-up names (gp_LoadApplicationSettings), under its site; the
# log folder is where the log goes without one (the application root). The paths are written with
# "\" separators, as the code reads them (frmNewdatabase takes a name without "\" for a bare file
# name); MONO_IOMAP maps them.
settings() {
  [ -f "$INI" ] && return
  mkdir -p "$(dirname "$INI")" "$WS/App_Data/FileAttachment"
  local prodcode
  prodcode=$(cd "$WS/bin" && csharp -r:./WebSuite.dll -e 'print(WebSuite.mdlEncryption.DoEncrypt("WS2015E"));')
  local password
  password=$(cd "$WS/bin" && csharp -r:./WebSuite.dll -e 'print(WebSuite.mdlEncryption.DoEncrypt("admin"));')
  local ws=${WS//\//\\}
  cat >"$INI" <<EOF
[APPSETTINGS]
DataProvider=JET
DBName=$ws\\App_Data\\Company.mdb
Password=$password
ProdCode=$prodcode
BQAPPMODE=Exists
FileAttachmentPath=$ws\\App_Data\\FileAttachment\\
ShowErrors=-1
LogEvents=False
LogPath=$ws\\
ReportsPath=$ws\\Reports
InvoicesPath=$ws\\Invoices
EOF
  echo "wrote the settings file $INI"
}

nginx_conf() {
  mkdir -p "$RUN/tmp"
  local user=""
  [ "$(id -u)" = 0 ] && user="user $(id -un) $(id -gn);"
  local fcgi="fastcgi_pass unix:$SOCK;
      fastcgi_param QUERY_STRING \$query_string;
      fastcgi_param REQUEST_METHOD \$request_method;
      fastcgi_param CONTENT_TYPE \$content_type;
      fastcgi_param CONTENT_LENGTH \$content_length;
      fastcgi_param SCRIPT_NAME \$fastcgi_script_name;
      fastcgi_param SCRIPT_FILENAME \$request_filename;
      fastcgi_param PATH_INFO \"\";
      fastcgi_param REQUEST_URI \$request_uri;
      fastcgi_param DOCUMENT_URI \$document_uri;
      fastcgi_param DOCUMENT_ROOT \$document_root;
      fastcgi_param SERVER_PROTOCOL \$server_protocol;
      fastcgi_param REQUEST_SCHEME \$scheme;
      fastcgi_param GATEWAY_INTERFACE CGI/1.1;
      fastcgi_param SERVER_SOFTWARE nginx;
      fastcgi_param REMOTE_ADDR \$remote_addr;
      fastcgi_param REMOTE_PORT \$remote_port;
      fastcgi_param SERVER_ADDR \$server_addr;
      fastcgi_param SERVER_PORT \$server_port;
      fastcgi_param SERVER_NAME \$server_name;
      fastcgi_param HTTP_HOST \$host:\$server_port;"
  cat >"$RUN/nginx.conf" <<EOF
# Generated by start.sh: changes are lost at the next start.
$user
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 256; }
http {
  include /etc/nginx/mime.types;
  # The pages are UTF-8 (ASP.NET's default response and request encoding), but Mono names no charset
  # in their Content-Type: without it a browser reads them, and posts their forms and links, as
  # windows-1252 (the lists' Chr(254) separator reached the server as U+FFFD).
  charset utf-8;
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/tmp/body;
  fastcgi_temp_path $RUN/tmp/fastcgi;
  proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi;
  scgi_temp_path $RUN/tmp/scgi;
  client_max_body_size 50m;
  server {
    listen 127.0.0.1:$PORT;
    server_name 127.0.0.1;
    # The code links to its start page both as Default.aspx and as default.aspx.
    rewrite ^(.*/)default\.aspx\$ \$1Default.aspx;
    location / {
      root $WS;
      index Default.aspx;
      $fcgi
    }
    location /ReportCenter/ {
      alias $RC/;
      index Default.aspx;
      $fcgi
    }
    location /Admin/ {
      alias $AD/;
      index Default.aspx;
      $fcgi
    }
  }
}
EOF
}

start() {
  mkdir -p "$RUN"
  if alive "$RUN/nginx.pid" || alive "$RUN/fastcgi.pid"; then stop >/dev/null; fi
  build
  database
  settings
  # The report layouts that both applications read (ReportsPath, InvoicesPath): a blank
  # placeholder for each layout the code names, listed in Reports/README, made when missing.
  tail -n +2 "$WS/Reports/README" | while IFS= read -r f; do
    [ -e "$WS/$f" ] || { mkdir -p "$WS/${f%/*}"; : >"$WS/$f"; }
  done
  # The Report Center's invoice folder, where gf_GetCorrectPath looks for a report after the
  # reports folder, and its settings file (gs_SettingPath, mdlReportCenterConnector), which names
  # the same company and folders as WebSuite's.
  mkdir -p "$RC/Invoices" "$RC/Setting"
  ln -sfn "$INI" "$RC/Setting/BQWEBIS2015.ini"
  nginx_conf
  rm -f "$SOCK"
  # Where the system has no en_US.UTF-8 locale, Mono's Encoding.Default is ASCII, which cannot hold
  # the "ö" that the event log (WriteToEventLogFile, the Log Viewer) separates its fields with: the
  # locale is compiled into run/locale and named by LOCPATH.
  if [ "$(locale -a 2>/dev/null | grep -ci '^en_US\.utf-\?8$')" = 0 ]; then
    mkdir -p "$RUN/locale"
    [ -d "$RUN/locale/en_US.UTF-8" ] || localedef -i en_US -f UTF-8 "$RUN/locale/en_US.UTF-8" 2>/dev/null || true
    export LOCPATH="$RUN/locale"
  fi
  # The native stand-ins (stubs/) sit next to the assemblies.
  export LD_LIBRARY_PATH="$WS/bin:$RC/bin:$AD/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
  setsid fastcgi-mono-server4 --applications="/:$WS,/ReportCenter:$RC,/Admin:$AD" \
    --socket=unix --filename="$SOCK" --logfile="$RUN/fastcgi.log" --loglevels=Standard \
    </dev/null >"$RUN/fastcgi.out" 2>&1 &
  echo $! >"$RUN/fastcgi.pid"
  for _ in $(seq 50); do [ -S "$SOCK" ] && break; sleep 0.2; done
  [ -S "$SOCK" ] || { echo "fastcgi-mono-server4 did not start: see $RUN/fastcgi.out"; exit 1; }
  chmod 666 "$SOCK"
  nginx -c "$RUN/nginx.conf" -p "$RUN" -e "$RUN/nginx-error.log" \
    || { stop >/dev/null; echo "nginx did not start (port $PORT taken?): see $RUN/nginx-error.log"; exit 1; }
  echo "$PORT" >"$RUN/port"
  echo "WebSuite:      http://127.0.0.1:$PORT/"
  echo "Report Center: http://127.0.0.1:$PORT/ReportCenter/Default.aspx"
  echo "Admin:         http://127.0.0.1:$PORT/Admin/frmStartupOptions.aspx?ReturnURL=http://127.0.0.1:$PORT/default.aspx&ReturnPath=$WS"
  echo "logs in $RUN/ ; stop with: $0 stop"
}

case "${1:-start}" in
  start) start ;;
  stop) stop ;;
  status) if alive "$RUN/nginx.pid" && alive "$RUN/fastcgi.pid"; then echo "running"; else echo "stopped"; exit 1; fi ;;
  *) echo "usage: $0 [start|stop|status]"; exit 2 ;;
esac
