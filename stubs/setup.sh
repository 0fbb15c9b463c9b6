#!/bin/bash
# Points the delivery platforms' host names at the stand-ins in stubs/platforms, without a change
# to any URL in the program: makes a local certificate authority and one server certificate whose
# subjectAltName lists every platform host the program calls (openssl), installs the authority in
# the system store (update-ca-certificates) and in Mono's (cert-sync), and maps the host names to
# 127.0.0.1 in /etc/hosts. Run as root. Re-runs keep the certificates and lines already there.
#
# Usage: bash stubs/setup.sh [CERT_DIR]      (or PLATSTUB_CERTS; default stubs/platforms/certs)
# Writes CERT_DIR/ca.crt, ca.key, server.crt, server.key.
set -eu

hosts=(
  merchant-api.ifood.com.br
  api.ccmpedidoonline.com.br
  deliveryapp.neemo.com.br
  api.melrelio.app
  delivery.wabiz.com.br
  developers.oimenu.com.br
  deliverydireto.com.br
  apimktprod.foodcrowd.com.br
  login.uber.com
  api.uber.com
  maps.googleapis.com
  www.uairango.com
  auth.deliverymuch.com.br
  api.deliverymuch.com.br
  byfood.com.br
  api-parceiros.anota.ai
  rests-integrations.auth0.com
  rests-integrations-dev.auth0.com
  services.rappi.com.br
  microservices.dev.rappi.com
  elrebex.com.br
  www.deeliv.app
  app.foodydelivery.com
  purple-box.aiqfome.com
  sandbox-raimundo.aiqfome.com
  pos.globalfoodsoft.com
  merchant.api.packk.com.br
  plataforma.guaxinim.packk.com.br
  api-integration.goomer.app
  api-integration.goomer.ninja
  integracao.cardapioweb.com
  integracao.sandbox.cardapioweb.com
  meucardapio.stand-in
  jimirobo.stand-in
  pedizap.stand-in
  pedizap2.stand-in
  oimenu.stand-in
  # store 2204's MySQL mirror, on MariaDB (003_Integracao/db/mariadb.sh)
  pedidos.example
  db.example
)

here=$(cd "$(dirname "$0")" && pwd)
dir=${1:-${PLATSTUB_CERTS:-$here/platforms/certs}}
mkdir -p "$dir"
cd "$dir"

# Certificate authority.
if [ ! -s ca.crt ] || [ ! -s ca.key ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -sha256 -days 3650 -keyout ca.key -out ca.crt \
    -subj "/CN=Integracao platform stand-ins CA $(od -An -N4 -tx4 /dev/urandom | tr -d ' ')" \
    -addext "basicConstraints=critical,CA:TRUE" -addext "keyUsage=critical,keyCertSign,cRLSign" 2>/dev/null
  rm -f server.crt
fi

# Server certificate: made again only when missing, not signed by ca.crt, or short of a host.
san="IP:127.0.0.1"
for h in "${hosts[@]}"; do san="$san,DNS:$h"; done
fresh=1
if [ -s server.crt ] && [ -s server.key ] && openssl verify -CAfile ca.crt server.crt >/dev/null 2>&1; then
  have=$(openssl x509 -in server.crt -noout -ext subjectAltName 2>/dev/null | tr -d ' \n')
  fresh=0
  for h in "${hosts[@]}"; do
    case ",$have," in *",DNS:$h,"*) ;; *) fresh=1 ;; esac
  done
fi
if [ "$fresh" = 1 ]; then
  openssl req -new -newkey rsa:2048 -nodes -keyout server.key -out server.csr \
    -subj "/CN=${hosts[0]}" 2>/dev/null
  printf 'subjectAltName=%s\nbasicConstraints=CA:FALSE\nkeyUsage=critical,digitalSignature,keyEncipherment\nextendedKeyUsage=serverAuth\n' "$san" > server.ext
  openssl x509 -req -in server.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 825 -sha256 \
    -extfile server.ext -out server.crt 2>/dev/null
  rm -f server.csr server.ext
  echo "setup.sh: made $dir/server.crt for ${#hosts[@]} hosts"
fi
chmod 600 ca.key server.key

# System store, then Mono's (Mono keeps its own copy of the trusted roots). Each authority has a
# name of its own, so the authorities of other checkouts on this machine stay trusted too.
dest=/usr/local/share/ca-certificates/integracao-platform-stand-ins-$(openssl x509 -hash -noout -in ca.crt).crt
if ! cmp -s ca.crt "$dest"; then
  cp ca.crt "$dest"
  update-ca-certificates >/dev/null 2>&1
  echo "setup.sh: installed the stand-ins' CA in the system store"
fi
if command -v cert-sync >/dev/null; then
  synced=0
  for f in /usr/share/.mono/new-certs/Trust/$(openssl x509 -hash -noout -in ca.crt).*; do
    [ -f "$f" ] && cmp -s <(openssl x509 -in "$f" -outform DER 2>/dev/null) <(openssl x509 -in ca.crt -outform DER) && synced=1
  done
  if [ "$synced" = 0 ]; then
    cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
    echo "setup.sh: synchronised Mono's certificate store"
  fi
else
  echo "setup.sh: cert-sync not found (mono-complete not installed): Mono will not trust the stand-ins yet" >&2
fi

# /etc/hosts: one block between markers, written in place (the file may be a bind mount).
begin="# >>> Integracao platform stand-ins"
end="# <<< Integracao platform stand-ins"
block=$(printf '%s\n' "$begin"; for h in "${hosts[@]}"; do printf '127.0.0.1 %s\n' "$h"; done; printf '%s\n' "$end")
current=$(sed -n "/^$begin\$/,/^$end\$/p" /etc/hosts)
if [ "$current" != "$block" ]; then
  rest=$(sed "/^$begin\$/,/^$end\$/d" /etc/hosts)
  printf '%s\n%s\n' "$rest" "$block" > /etc/hosts
  echo "setup.sh: mapped ${#hosts[@]} platform hosts to 127.0.0.1 in /etc/hosts"
fi
