#!/bin/bash
# Sets up the program's database server on this machine: installs and starts MariaDB, loads
# the schema of `registration`, creates the account that the program's connection string
# names and points the program's server name db.example at this machine.
set -e
cd "$(dirname "$0")"
[ -x /usr/sbin/mariadbd ] || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server; }
service mariadb start
mariadb < registration.sql
mariadb -e "CREATE USER IF NOT EXISTS '<db-user>'@'localhost' IDENTIFIED BY '<db-password>';
            GRANT ALL ON registration.* TO '<db-user>'@'localhost';"
grep -q ' db\.example$' /etc/hosts || echo '127.0.0.1 db.example' >> /etc/hosts
