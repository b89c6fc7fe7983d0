#!/bin/bash
# Usage: stubs/ldap/start.sh [extra.ldif ...]  -> slapd on ldap://127.0.0.1:3890/, base dc=welnono,dc=test
set -e
here=$(cd "$(dirname "$0")" && pwd)
run=/tmp/welnono-ldap
ldifs=("$here/base.ldif" "$@")

if [ -f "$run/slapd.pid" ]; then
    kill "$(cat "$run/slapd.pid")" 2>/dev/null || true
    for _ in $(seq 50); do [ -f "$run/slapd.pid" ] || break; sleep 0.1; done
fi
rm -rf "$run" && mkdir -p "$run/data"
for f in "${ldifs[@]}"; do slapadd -q -f "$here/slapd.conf" -l "$f"; done
slapd -f "$here/slapd.conf" -h ldap://127.0.0.1:3890/
for _ in $(seq 50); do
    ldapsearch -x -H ldap://127.0.0.1:3890 -b dc=welnono,dc=test -s base >/dev/null 2>&1 && exit 0
    sleep 0.2
done
echo "slapd did not answer on 127.0.0.1:3890" >&2; exit 1
