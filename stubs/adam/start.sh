#!/bin/sh
# Starts the ADAM stand-in (OpenLDAP's slapd) on 127.0.0.1:2389, 389, 636 (SSL) and 1389, freshly
# seeded, unless it already answers; its new self-signed certificate goes into the user's Mono
# trust store. Stop it with: kill $(cat /tmp/adam-stub/slapd.pid)
set -e
here=$(cd "$(dirname "$0")" && pwd)
run=/tmp/adam-stub
ldapsearch -x -H ldap://127.0.0.1:2389 -b "" -s base >/dev/null 2>&1 && exit 0
rm -rf "$run" && mkdir -p "$run/myappxx" "$run/myapp"
openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=127.0.0.1" -addext "subjectAltName=IP:127.0.0.1" \
  -keyout "$run/key.pem" -out "$run/cert.pem" 2>/dev/null
# cert-sync would drop the new certificate where one of an earlier start holds its file name.
rm -f "${XDG_CONFIG_HOME:-$HOME/.config}/.mono/new-certs/Trust/$(openssl x509 -hash -noout -in "$run/cert.pem").0"
cert-sync --quiet --user "$run/cert.pem"
sed "s#@RUN@#$run#g; s#@HERE@#$here#g" "$here/slapd.conf" > "$run/slapd.conf"
slapadd -q -f "$run/slapd.conf" -b "DC=MyAppXX,DC=BELNORIO,DC=COM" -l "$here/myappxx.ldif"
slapadd -q -f "$run/slapd.conf" -b "CN=MyApp,DC=EXAMPLECORP,DC=COM" -l "$here/myapp.ldif"
slapd -f "$run/slapd.conf" -h "ldap://127.0.0.1:2389/ ldap://127.0.0.1:389/ ldaps://127.0.0.1:636/ ldap://127.0.0.1:1389/"
for i in 1 2 3 4 5 6 7 8 9 10; do
  ldapsearch -x -H ldap://127.0.0.1:2389 -b "" -s base >/dev/null 2>&1 && exit 0
  sleep 1
done
echo "ADAM stand-in did not start" >&2
exit 1
