#!/usr/bin/env bash
# Installs what the build, the tests and the programs need on a Debian machine, and starts the stand-ins
# for the hosts the code expects (see README.md). Safe to run again: what runs already is left alone.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
need=(mono-complete xvfb xauth locales fonts-droid-fallback cups printer-driver-cups-pdf python3-aiosmtpd postgresql python3-psycopg2)
missing=()
for p in "${need[@]}"; do dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p"); done
if ((${#missing[@]})); then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
fi

# The code expects Chinese (zh-CN) dates and numbers.
if ! locale -a 2>/dev/null | grep -qi '^zh_CN.utf8$'; then
  sed -i 's/^# *zh_CN.UTF-8 UTF-8/zh_CN.UTF-8 UTF-8/' /etc/locale.gen
  locale-gen >/dev/null
fi

# Mono's file dialogs may open on the desktop folder (the last folder they remember); without one they stop on an error box.
mkdir -p "$HOME/Desktop"

up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
wait_up() { for _ in $(seq 50); do up "$1" && return 0; sleep 0.2; done; echo "port $1 did not open" >&2; return 1; }

# The update web server (AppUpdate.loadFile): static files under stubs/update-server on 127.0.0.1:8088.
if ! up 8088; then
  (cd "$here/update-server" && setsid /usr/bin/python3 -m http.server 8088 --bind 127.0.0.1 >/tmp/update-server.log 2>&1 &)
  wait_up 8088
fi

# A printer: CUPS with the PDF queue of printer-driver-cups-pdf as the default.
cups_up() { lpstat -r 2>/dev/null | grep -q 'is running'; }
if ! cups_up; then
  cupsd
  for _ in $(seq 50); do cups_up && break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
  lpadmin -d PDF
fi

# A mail server (DataSetExport.SendEMail): aiosmtpd on 127.0.0.1:25, keeping each message in a maildir.
if ! up 25; then
  mkdir -p /tmp/smtp-maildir/cur /tmp/smtp-maildir/new /tmp/smtp-maildir/tmp
  setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox /tmp/smtp-maildir >/tmp/smtp.log 2>&1 &
  wait_up 25
fi

# SQL Server (QUATEVIO's DBConn): PostgreSQL behind the TDS stand-in stubs/sqlserver/sqlserver.py on 127.0.0.1:1433,
# with the login and database that 006_QUATEVIO/src/System.Config names; the schema goes in through the stand-in.
if ! up 5432; then
  service postgresql start >/dev/null
  wait_up 5432
fi
pg() { runuser -u postgres -- psql -qtA "$@"; }
[[ $(pg -c "select 1 from pg_roles where rolname='messalert'") ]] || pg -c "create role messalert login password 'MessAlert#2026'"
[[ $(pg -c "select 1 from pg_database where datname='MessAlert'") ]] || pg -c "create database \"MessAlert\" owner messalert encoding 'UTF8' template template0"
if ! up 1433; then
  setsid /usr/bin/python3 "$here/sqlserver/sqlserver.py" >/tmp/sqlserver.log 2>&1 &
  wait_up 1433
fi
if [[ ! $(pg -d MessAlert -c "select to_regclass('esst_mas_results')") ]]; then
  csharp -r:System.Data -e "var c = new System.Data.SqlClient.SqlConnection(\"Data Source=127.0.0.1;Initial Catalog=MessAlert;User Id=messalert;Password=MessAlert#2026\"); c.Open();
    new System.Data.SqlClient.SqlCommand(System.IO.File.ReadAllText(\"$here/../006_QUATEVIO/src/MessAlert.sql\"), c).ExecuteNonQuery();" >/tmp/messalert-schema.log 2>&1
  [[ $(pg -d MessAlert -c "select to_regclass('esst_mas_results')") ]] || { cat /tmp/messalert-schema.log >&2; exit 1; }
fi
