#!/usr/bin/env bash
# Makes a test signing certificate and puts it with its key into Mono's CurrentUser\My store ($HOME/.config/.mono),
# trusted for the user so that a valid-only lookup finds it. Prints the certificate's thumbprint.
# usage: make-cert.sh <folder> [common-name]
set -euo pipefail
dir=$(mkdir -p "$1" && cd "$1" && pwd); cn=${2:-GalmeTix Test Signer}; pw=pfx-password
# no keyUsage extension, so that Mono accepts the certificate as its own anchor
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$cn/O=Test" \
  -keyout "$dir/signer.key" -out "$dir/signer.pem" 2>/dev/null
# a legacy PFX: Mono cannot read OpenSSL 3's default
openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 \
  -in "$dir/signer.pem" -inkey "$dir/signer.key" -out "$dir/signer.pfx" -passout "pass:$pw"
certmgr -add -c -p "$pw" My "$dir/signer.pfx" >/dev/null
cert-sync --quiet --user "$dir/signer.pem" >/dev/null
# Mono's X509Store(StoreLocation.CurrentUser) opens the store "MY": on Windows the same as My
certs=${XDG_CONFIG_HOME:-$HOME/.config}/.mono/certs
[ -L "$certs/MY" ] || { rmdir "$certs/MY" 2>/dev/null || true; ln -s My "$certs/MY"; }
openssl x509 -in "$dir/signer.pem" -noout -fingerprint -sha1 | sed 's/.*=//; s/://g'
