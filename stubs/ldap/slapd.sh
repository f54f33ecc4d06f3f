#!/bin/bash
# The directory the lookup page searches: Debian's slapd, started by hand on a loopback port
# (LDAP_PORT, default 3890) with its own config and data under a folder of its own (argument 1),
# loaded from directorio.ldif; no root and no system service. Prints slapd's pid.
set -e
DIR="$1"; PORT="${LDAP_PORT:-3890}"; HERE="$(cd "$(dirname "$0")" && pwd)"
mkdir -p "$DIR/datos"
cat > "$DIR/slapd.conf" <<CONF
include /etc/ldap/schema/core.schema
include /etc/ldap/schema/cosine.schema
include /etc/ldap/schema/inetorgperson.schema
modulepath /usr/lib/ldap
moduleload back_mdb
pidfile $DIR/slapd.pid
database mdb
suffix "dc=intranet,dc=local"
rootdn "cn=admin,dc=intranet,dc=local"
rootpw secreto
directory $DIR/datos
access to * by * read
CONF
rm -f "$DIR/datos/"*
slapadd -q -f "$DIR/slapd.conf" -l "$HERE/directorio.ldif"
slapd -f "$DIR/slapd.conf" -h "ldap://127.0.0.1:$PORT/"
for i in $(seq 1 50); do [ -s "$DIR/slapd.pid" ] && break; sleep 0.1; done
cat "$DIR/slapd.pid"
