#!/usr/bin/env bash
# Installs what this machine lacks (first run), starts MariaDB and PostgreSQL when they are not running and
# (re)creates the sample ERP databases of stubs/erp. Usage: scripts/services.sh
set -euo pipefail
top=$(cd "$(dirname "$0")/.." && pwd)

need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v mysqld >/dev/null || need+=(mariadb-server)
command -v pg_ctlcluster >/dev/null || need+=(postgresql)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
command -v gcc >/dev/null || need+=(gcc)
[ -d /usr/lib/python3/dist-packages/pyftpdlib ] || need+=(python3-pyftpdlib)
command -v openssl >/dev/null || need+=(openssl)
command -v cupsd >/dev/null || need+=(cups cups-client)
[ -d /usr/share/ppd/cups-pdf ] || need+=(printer-driver-cups-pdf)
locale -a 2>/dev/null | grep -qi 'pt_BR.utf8' || need+=(locales)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
if ! locale -a 2>/dev/null | grep -qi 'pt_BR.utf8'; then
  sed -i 's/^# *pt_BR.UTF-8/pt_BR.UTF-8/' /etc/locale.gen && locale-gen >/dev/null
fi
command -v dotnet >/dev/null || { echo "the .NET SDK (dotnet) is needed"; exit 1; }

mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
pg_isready -q -h 127.0.0.1 || service postgresql start >/dev/null
for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && pg_isready -q -h 127.0.0.1 && break; sleep 1; done

for erp in torronex parse; do
  mysql -u root -e "DROP DATABASE IF EXISTS renberel_$erp; CREATE DATABASE renberel_$erp CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'renberel'@'localhost' IDENTIFIED BY 'renberel';
    CREATE USER IF NOT EXISTS 'renberel'@'127.0.0.1' IDENTIFIED BY 'renberel';
    GRANT ALL ON renberel_$erp.* TO 'renberel'@'localhost'; GRANT ALL ON renberel_$erp.* TO 'renberel'@'127.0.0.1';"
  mysql -u root "renberel_$erp" < "$top/stubs/erp/$erp.sql"
done

# The code writes '' into numeric columns (new ids), as the ERP servers it was made for accept: no strict mode.
mysql -u root -e "SET GLOBAL sql_mode='NO_ENGINE_SUBSTITUTION'"
# The framework's own database (tests and example) and the fixed web server of clsConexao.AbrirConexaoWeb.
mysql -u root -e "CREATE DATABASE IF NOT EXISTS renberel_framework; GRANT ALL ON \`renberel\\_%\`.* TO 'renberel'@'localhost';
  GRANT ALL ON \`renberel\\_%\`.* TO 'renberel'@'127.0.0.1'; CREATE DATABASE IF NOT EXISTS banco_web;
  CREATE USER IF NOT EXISTS 'usuario_web'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
  CREATE USER IF NOT EXISTS 'usuario_web'@'127.0.0.1' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
  GRANT ALL ON banco_web.* TO 'usuario_web'@'localhost'; GRANT ALL ON banco_web.* TO 'usuario_web'@'127.0.0.1';"

psql_root() { su postgres -c "psql -q -v ON_ERROR_STOP=1 $*" >/dev/null; }
psql_root -c "\"DO \\\$\\\$BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname='renberel') THEN CREATE ROLE renberel LOGIN PASSWORD 'renberel'; END IF; END\\\$\\\$\""
for erp in sysmo superus; do
  psql_root -c "\"DROP DATABASE IF EXISTS renberel_$erp\"" -c "\"CREATE DATABASE renberel_$erp OWNER renberel\""
  PGPASSWORD=renberel psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U renberel -d "renberel_$erp" -f "$top/stubs/erp/$erp.sql" >/dev/null
done
# CUPS with a virtual PDF printer standing in for the receipt printer (queue "Recibo", PDFs in ~/PDF).
pgrep -x cupsd >/dev/null || service cups start >/dev/null
for i in $(seq 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
lpstat -p Recibo >/dev/null 2>&1 || lpadmin -p Recibo -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_noopt.ppd
lpstat -d 2>/dev/null | grep -q Recibo || lpadmin -d Recibo

# A certificate for the stand-in SMTP server's STARTTLS (127.0.0.1), from a local CA that this machine and Mono trust.
cert="$top/stubs/smtp/cert"
if [ ! -f "$cert/servidor.pem" ]; then
  mkdir -p "$cert"
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=RenbeRel stubs CA $(date +%s%N)" -keyout "$cert/ca.key" -out "$cert/ca.pem" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=localhost" -keyout "$cert/chave.pem" -out "$cert/pedido.csr" 2>/dev/null
  printf "subjectAltName=IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost\nbasicConstraints=CA:FALSE\nextendedKeyUsage=serverAuth\n" > "$cert/ext.cnf"
  openssl x509 -req -in "$cert/pedido.csr" -CA "$cert/ca.pem" -CAkey "$cert/ca.key" -CAcreateserial -days 3650 \
    -extfile "$cert/ext.cnf" -out "$cert/folha.pem" 2>/dev/null
  cat "$cert/folha.pem" "$cert/ca.pem" > "$cert/servidor.pem"
fi
# Trust this checkout's CA (another checkout's run may have put its own in its place).
if ! cmp -s "$cert/ca.pem" /usr/local/share/ca-certificates/renberel-stubs.crt; then
  cp "$cert/ca.pem" /usr/local/share/ca-certificates/renberel-stubs.crt
  update-ca-certificates >/dev/null 2>&1
  cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null 2>&1 || true
fi
echo "services: MariaDB, PostgreSQL and CUPS up, sample ERP databases loaded"
