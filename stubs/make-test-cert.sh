#!/bin/bash
# Makes a self-signed test certificate with OpenSSL and puts it, with its private key, into
# Mono's CurrentUser\My store (under $HOME/.config/.mono), for trying ESignLibrary.ESign by hand.
# Usage: make-test-cert.sh [subject CN]   (the key files live only in a temporary folder)
set -e
CN="${1:-ECUSTOOL Test Signer}"
PASS=test123
TMP=$(mktemp -d)
trap 'rm -rf "$TMP"' EXIT
openssl req -x509 -newkey rsa:2048 -nodes -days 365 -subj "/CN=$CN" \
  -keyout "$TMP/key.pem" -out "$TMP/cert.pem" 2>/dev/null
openssl x509 -in "$TMP/cert.pem" -outform DER -out "$TMP/cert.cer"
openssl pkcs12 -export -in "$TMP/cert.pem" -inkey "$TMP/key.pem" -out "$TMP/cert.pfx" -passout pass:$PASS \
  -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1
certmgr -add -c My "$TMP/cert.cer" >/dev/null
certmgr -importKey -c -p $PASS My "$TMP/cert.pfx" >/dev/null
echo "Added \"CN=$CN\" with its key to CurrentUser\\My under $HOME"
