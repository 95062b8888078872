#!/usr/bin/env bash
# Makes a test CA and a signing certificate issued by it, and puts them in Mono's stores
# (see ../shared/platform.md). Prints the certificate's serial number.
set -euo pipefail
dir="$HOME/.config/ralvania-test"
mono="$HOME/.config/.mono"
if [ ! -f "$dir/serial" ]; then
  mkdir -p "$dir" && cd "$dir"
  openssl req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.pem -days 3650 -subj "/CN=RalvaNia Teste CA" \
    -addext "basicConstraints=critical,CA:true" -addext "keyUsage=critical,keyCertSign,cRLSign" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -keyout leaf.key -out leaf.csr -subj "/CN=EMPRESA TESTE:12345678000195" 2>/dev/null
  printf 'keyUsage=critical,digitalSignature\nbasicConstraints=CA:false\n' > leaf.ext
  openssl x509 -req -in leaf.csr -CA ca.pem -CAkey ca.key -CAcreateserial -days 3650 -extfile leaf.ext -out leaf.pem 2>/dev/null
  openssl x509 -in leaf.pem -outform DER -out leaf.cer
  openssl pkcs12 -export -legacy -in leaf.pem -inkey leaf.key -out leaf.pfx -passout pass:teste
  mkdir -p "$mono/new-certs/Trust" "$mono/certs"
  cp ca.pem "$mono/new-certs/Trust/$(openssl x509 -hash -noout -in ca.pem).0"
  certmgr -add -c My leaf.cer >/dev/null
  certmgr -importKey -c -p teste My leaf.pfx >/dev/null
  [ -e "$mono/certs/MY" ] || ln -s My "$mono/certs/MY"
  openssl x509 -in leaf.pem -noout -serial | cut -d= -f2 > serial
fi
cat "$dir/serial"
