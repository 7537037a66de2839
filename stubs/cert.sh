#!/usr/bin/env bash
# Makes a self-signed certificate for localhost, once, for the stand-in's HTTPS listener on
# port 443: puts it where Mono's HttpListener takes it and has Mono trust it. No key is committed.
set -e
dir="$HOME/.config/.mono/httplistener"
[ -f "$dir/443.cer" ] && [ -f "$dir/443.pvk" ] && exit 0
mkdir -p "$dir"
tmp=$(mktemp -d)
# Mono's TLS refuses a key whose d, dp, dq or qinv is short of full length: make such a key again.
while :; do
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=localhost \
    -addext subjectAltName=DNS:localhost -keyout "$tmp/key.pem" -out "$tmp/cert.pem" 2>/dev/null
  openssl rsa -in "$tmp/key.pem" -traditional -outform DER 2>/dev/null | openssl asn1parse -inform DER |
    awk -F: '/INTEGER/ {n++; if ((n == 4 && length($NF) != 512) || (n >= 7 && length($NF) != 256)) bad = 1}
      END {exit bad || n != 9}' && break
done
openssl x509 -in "$tmp/cert.pem" -outform DER -out "$dir/443.cer"
openssl rsa -in "$tmp/key.pem" -outform PVK -pvk-none -out "$dir/443.pvk" 2>/dev/null
cert-sync --quiet --user "$tmp/cert.pem"
rm -rf "$tmp"
