#!/usr/bin/env bash
# Stand-in for the signer's certificate device (the USB token on the users' machines): makes a
# self-signed test certificate with openssl and installs it, with its private key, into Mono's
# current-user My store. Its subject "Signataire ASAP Test" is the key to give in field 11 of
# RecetteAl's first line.
set -e
SUJET="Signataire ASAP Test"
if certmgr -list -c My 2>/dev/null | grep -q "$SUJET"; then exit 0; fi
dir=$(mktemp -d)
trap 'rm -rf "$dir"' EXIT
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$SUJET/O=ASAP" \
    -keyout "$dir/key.pem" -out "$dir/cert.pem" 2>/dev/null
openssl x509 -in "$dir/cert.pem" -outform DER -out "$dir/cert.cer"
openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 \
    -inkey "$dir/key.pem" -in "$dir/cert.pem" -passout pass:asap -out "$dir/key.pfx"
certmgr -add -c My "$dir/cert.cer" >/dev/null
certmgr -importKey -c -p asap My "$dir/key.pfx" >/dev/null
