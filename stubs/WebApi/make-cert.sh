#!/bin/sh
# Makes a local certificate authority and a server certificate for 127.0.0.1/localhost in
# stubs/WebApi/certs (once), and has Mono (cert-sync --user) trust the authority, so that the
# program's HTTPS calls (MSAL, HttpClient) reach the web stand-in. Prints the CA file's path.
# The address is also a DNS name in the certificate: Mono's TLS matches an IP host against DNS names.
set -e
dir="$(cd "$(dirname "$0")" && pwd)/certs"
mkdir -p "$dir"
cd "$dir"
if [ ! -f server.pem ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=Web stand-in local CA" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" \
    -keyout ca.key -out ca.pem 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=127.0.0.1" -keyout server.key -out server.csr 2>/dev/null
  printf "subjectAltName=IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost\nbasicConstraints=CA:FALSE\nkeyUsage=digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n" > server.ext
  openssl x509 -req -in server.csr -CA ca.pem -CAkey ca.key -CAcreateserial -days 3650 -extfile server.ext -out server.pem 2>/dev/null
fi
if command -v cert-sync >/dev/null 2>&1; then
  # Twice: a new authority with the old one's name is first swapped for it and then dropped.
  cert-sync --quiet --user ca.pem >/dev/null
  cert-sync --quiet --user ca.pem >/dev/null
fi
# The browser that opens the QuickBooks consent page (dillo) trusts the authority too.
mkdir -p ~/.dillo/certs && cp ca.pem ~/.dillo/certs/"$(openssl x509 -hash -noout -in ca.pem)".0
echo "$dir/ca.pem"
