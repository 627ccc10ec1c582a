#!/usr/bin/env bash
# Stands for the maker's cloud database server: starts a local MariaDB on 127.0.0.1 with its own
# port and data folder, serving only TLS connections with a server certificate for localhost that a
# local CA (made here with openssl) signs. On the first start it creates the data folder and loads
# schema.sql (database, tables, one organisation, one active user, the service account). It then
# writes App.config, the example configuration in the form LegacyCloud.ImportConfiguration reads
# (connection "bbddServerMySQLLocalHost2" to 127.0.0.1, trusting the local CA through SslCa).
# Usage: start.sh [stop]. Folder: $PELBETOR_CLOUD_DIR (default /tmp/pelbetor-cloud-server);
# port: $PELBETOR_CLOUD_PORT (default 33061). Running it again while the server runs only rewrites
# App.config.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
dir="${PELBETOR_CLOUD_DIR:-/tmp/pelbetor-cloud-server}"
port="${PELBETOR_CLOUD_PORT:-33061}"
socket="$dir/mariadb.sock"
pidfile="$dir/mariadb.pid"

running() { [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; }

if [ "${1:-}" = "stop" ]; then
    if running; then
        pid="$(cat "$pidfile")"
        kill "$pid"
        while kill -0 "$pid" 2>/dev/null; do sleep 0.2; done
    fi
    exit 0
fi

mkdir -p "$dir"
if ! running; then
    # A local CA and a server certificate for localhost and 127.0.0.1, made at every start.
    openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj "/CN=PelbeTor local cloud CA" \
        -keyout "$dir/ca-key.pem" -out "$dir/ca.pem" 2>/dev/null
    openssl req -newkey rsa:2048 -nodes -subj "/CN=localhost" \
        -keyout "$dir/server-key.pem" -out "$dir/server.csr" 2>/dev/null
    printf 'subjectAltName=DNS:localhost,IP:127.0.0.1\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' > "$dir/server.ext"
    openssl x509 -req -in "$dir/server.csr" -CA "$dir/ca.pem" -CAkey "$dir/ca-key.pem" -CAcreateserial \
        -days 30 -extfile "$dir/server.ext" -out "$dir/server-cert.pem" 2>/dev/null

    if [ ! -d "$dir/data/mysql" ]; then
        mariadb-install-db --no-defaults --user="$(id -un)" --datadir="$dir/data" \
            --auth-root-authentication-method=socket --skip-test-db > "$dir/install.log" 2>&1
    fi
    mariadbd --no-defaults --user="$(id -un)" --datadir="$dir/data" --socket="$socket" \
        --pid-file="$pidfile" --port="$port" --bind-address=127.0.0.1 --skip-name-resolve \
        --log-error="$dir/mariadb.log" --character-set-server=utf8mb4 \
        --ssl-ca="$dir/ca.pem" --ssl-cert="$dir/server-cert.pem" --ssl-key="$dir/server-key.pem" \
        --require-secure-transport=ON --tls-version=TLSv1.2,TLSv1.3 > /dev/null 2>&1 &
    for _ in $(seq 1 100); do
        mariadb-admin --no-defaults --socket="$socket" -u"$(id -un)" ping > /dev/null 2>&1 && break
        sleep 0.2
    done
    if ! mariadb-admin --no-defaults --socket="$socket" -u"$(id -un)" ping > /dev/null 2>&1; then
        echo "MariaDB did not start; see $dir/mariadb.log" >&2
        exit 1
    fi
    if [ ! -d "$dir/data/pelbetor" ]; then
        mariadb --no-defaults --socket="$socket" -u"$(id -un)" < "$here/schema.sql"
    fi
fi

cat > "$dir/App.config" <<XML
<?xml version="1.0" encoding="utf-8"?>
<!-- Example configuration for the local cloud server started by stubs/cloud-server/start.sh.
     Import it with the program's switch import-cloud-configuration followed by this file's path,
     or with the "Importar configuración…" button of the cloud login window. -->
<configuration>
  <connectionStrings>
    <add name="bbddServerMySQLLocalHost2" connectionString="Server=127.0.0.1;Port=$port;Database=pelbetor;User ID=pelbetor_servicio;Password=pelbetor-servicio-local;SslCa=$dir/ca.pem" />
  </connectionStrings>
</configuration>
XML
echo "$dir/App.config"
