# Windows logon stand-in: a throwaway Kerberos realm served by Debian's MIT KDC on 127.0.0.1, with a
# principal for the user and the SQL Server service principals. Source it: it starts the KDC once,
# runs kinit and exports KRB5_CONFIG and KRB5CCNAME for the program, sqlcmd and the tests.
export KRB5_DIR=${KRB5_DIR:-/tmp/databaseinstallator-krb5}
export KRB5_CONFIG=$KRB5_DIR/krb5.conf KRB5_KDC_PROFILE=$KRB5_DIR/kdc.conf KRB5CCNAME=FILE:$KRB5_DIR/ccache
if [ ! -f "$KRB5_DIR/principal" ]; then
  mkdir -p "$KRB5_DIR"
  cat > "$KRB5_CONFIG" <<CONF
[libdefaults]
 default_realm = INSTALATOR.TEST
 dns_lookup_kdc = false
 rdns = false
 dns_canonicalize_hostname = false
[realms]
 INSTALATOR.TEST = {
  kdc = 127.0.0.1:10088
 }
CONF
  cat > "$KRB5_KDC_PROFILE" <<CONF
[kdcdefaults]
 kdc_ports = 10088
 kdc_tcp_ports = 10088
[realms]
 INSTALATOR.TEST = {
  database_name = $KRB5_DIR/principal
  key_stash_file = $KRB5_DIR/stash
 }
CONF
  kdb5_util create -s -r INSTALATOR.TEST -P stand-in >/dev/null
  for p in "$(id -un)" MSSQLSvc/localhost MSSQLSvc/localhost:1433; do kadmin.local -q "addprinc -randkey $p" >/dev/null; done
  kadmin.local -q "ktadd -k $KRB5_DIR/user.keytab $(id -un)" >/dev/null
fi
pgrep -f "krb5kdc.*$KRB5_DIR" >/dev/null || krb5kdc -P "$KRB5_DIR/kdc.pid" -r INSTALATOR.TEST
kinit -k -t "$KRB5_DIR/user.keytab" "$(id -un)"
