#!/usr/bin/env bash
# Setup for the activation server stand-in (run as root): the activation host name resolves to
# this machine and the stand-in's certificate, made here, is trusted by Mono (cert-sync).
# Writes the certificate and key to the folder given as $1 (default: this folder's cert/).
set -eu
host=www.activation-server.example
dir=${1:-"$(dirname "$0")/cert"}
mkdir -p "$dir"
grep -q " $host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
if [ ! -f "$dir/server.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$host" \
    -addext "subjectAltName=DNS:$host" -addext "basicConstraints=critical,CA:TRUE" \
    -keyout "$dir/server.key" -out "$dir/server.crt" 2>/dev/null
fi
cp "$dir/server.crt" /usr/local/share/ca-certificates/activation-stand-in.crt
update-ca-certificates >/dev/null
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
