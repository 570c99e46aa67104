#!/usr/bin/env bash
# 取置データベース: MariaDB を導入し (ない場合)、localhost で起動し、データベースと
# ユーザー (clsCommDB/Jouhou.xml の接続文字列と同じ) を作り、schema.sql を読み込む。
# 再実行しても安全。
set -euo pipefail
cd "$(dirname "$0")"

if ! command -v mariadbd >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi

if ! mariadb-admin ping --silent >/dev/null 2>&1; then
    mkdir -p /run/mysqld
    chown mysql:mysql /run/mysqld
    [ -d /var/lib/mysql/mysql ] || mariadb-install-db --user=mysql >/dev/null
    setsid mariadbd-safe --bind-address=127.0.0.1 </dev/null >/dev/null 2>&1 &
    for i in $(seq 60); do
        mariadb-admin ping --silent >/dev/null 2>&1 && break
        sleep 1
    done
fi

mariadb <<'SQL'
CREATE DATABASE IF NOT EXISTS TRTZ CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'trtz'@'localhost' IDENTIFIED BY 'trtz';
GRANT ALL ON TRTZ.* TO 'trtz'@'localhost';
SQL
mariadb TRTZ < schema.sql
echo "MariaDB: database TRTZ ready on localhost"
