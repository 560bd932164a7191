#!/bin/bash
# HTTPS on loopback for the update server stand-in (UpdateServer.exe); safe to run again:
# - /etc/hosts gets "127.0.0.1 NAME" for download.example, updates.example and download.updates.example
#   where missing;
# - a self-signed certificate for the three names is made once in $XDG_CONFIG_HOME/quarozo-updateserver
#   (default ~/.config), trusted for this user's Mono (cert-sync --user) and handed to Mono's HttpListener
#   for port 443 ($XDG_CONFIG_HOME/.mono/httplistener/443.cer, 443.pvk).
# Program and server must run with the same XDG_CONFIG_HOME (and HOME) as this script did.
set -euo pipefail
conf="${XDG_CONFIG_HOME:-$HOME/.config}"
dir="$conf/quarozo-updateserver" listener="$conf/.mono/httplistener"
for name in download.example updates.example download.updates.example; do
  grep -Eq "^127\.0\.0\.1([[:space:]]+[^[:space:]#]+)*[[:space:]]+${name//./\\.}([[:space:]]|#|$)" /etc/hosts ||
    echo "127.0.0.1 $name" | { if [ -w /etc/hosts ]; then tee -a /etc/hosts; else sudo tee -a /etc/hosts; fi; } >/dev/null
done
mkdir -p "$dir" "$listener"
if [ ! -f "$dir/cert.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -keyout "$dir/key.pem" -out "$dir/cert.pem" \
    -subj "/CN=download.example" \
    -addext "subjectAltName=DNS:download.example,DNS:updates.example,DNS:download.updates.example" 2>/dev/null
  rm -f "$listener/443.cer" "$listener/443.pvk"
fi
cert-sync --quiet --user "$dir/cert.pem" >/dev/null
[ -f "$listener/443.cer" ] || openssl x509 -in "$dir/cert.pem" -outform DER -out "$listener/443.cer"
[ -f "$listener/443.pvk" ] || openssl rsa -in "$dir/key.pem" -outform PVK -pvk-none -out "$listener/443.pvk" 2>/dev/null
