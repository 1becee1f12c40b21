#!/usr/bin/env bash
# Makes a SoftHSM2 token in a folder of its own: an RSA 2048 key and a self-signed certificate
# sharing one CKA_ID, logged in with a user PIN. Use it with: export SOFTHSM2_CONF=<folder>/softhsm2.conf
# usage: make-token.sh <folder> [user-pin]
set -euo pipefail
dir=$(mkdir -p "$1" && cd "$1" && pwd); pin=${2:-1234}
lib=/usr/lib/softhsm/libsofthsm2.so
rm -rf "$dir/tokens" && mkdir -p "$dir/tokens"
printf 'directories.tokendir = %s/tokens\nobjectstore.backend = file\nlog.level = ERROR\n' "$dir" > "$dir/softhsm2.conf"
export SOFTHSM2_CONF=$dir/softhsm2.conf
softhsm2-util --init-token --free --label signer --so-pin 12345678 --pin "$pin" >/dev/null
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=Token Signer/O=Test" \
  -keyout "$dir/key.pem" -out "$dir/cert.pem" 2>/dev/null
openssl pkcs8 -topk8 -nocrypt -in "$dir/key.pem" -outform DER -out "$dir/key.der"
openssl x509 -in "$dir/cert.pem" -outform DER -out "$dir/cert.der"
for obj in "key.der privkey" "cert.der cert"; do
  set -- $obj
  pkcs11-tool --module "$lib" --login --pin "$pin" --write-object "$dir/$1" --type "$2" --id 01 --label signer >/dev/null
done
echo "token ready: SOFTHSM2_CONF=$SOFTHSM2_CONF"
