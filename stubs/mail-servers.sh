#!/usr/bin/env bash
# The POP3 and SMTP servers for Email Mode, real Debian servers on 127.0.0.1 in a folder of their own:
# dovecot-pop3d (plaintext login without SSL, one passwd-file user, maildir) and an aiosmtpd receiver that stores
# each message it gets as a file in <folder>/smtp/new. A mail for the user is delivered by writing it into
# <folder>/mail/<user>/Maildir/new.
# usage: mail-servers.sh <folder> <user> <password> [pop3-port] [smtp-port]   (stop: mail-servers.sh <folder> stop)
set -euo pipefail
dir=$(mkdir -p "$1" && cd "$1" && pwd)
if [ "${2:-}" = stop ]; then
  for pid in $(cat "$dir/run/master.pid" "$dir/smtp.pid" 2>/dev/null); do
    kill "$pid" && while kill -0 "$pid" 2>/dev/null; do sleep 0.1; done
  done
  exit 0
fi
user=$2; password=$3; pop=${4:-11110}; smtp=${5:-12525}
mkdir -p "$dir/run" "$dir/mail/$user/Maildir/new" "$dir/mail/$user/Maildir/cur" "$dir/mail/$user/Maildir/tmp" "$dir/smtp/new" "$dir/smtp/cur" "$dir/smtp/tmp"
echo "$user:{PLAIN}$password" > "$dir/passwd"
chown -R mail:mail "$dir/mail"
cat > "$dir/dovecot.conf" <<CONF
base_dir = $dir/run
log_path = $dir/dovecot.log
protocols = pop3
listen = 127.0.0.1
ssl = no
first_valid_uid = $(id -u mail)
disable_plaintext_auth = no
login_trusted_networks = 127.0.0.0/8
auth_mechanisms = plain login
mail_location = maildir:~/Maildir
pop3_uidl_format = %08Xu%08Xv
passdb {
  driver = passwd-file
  args = scheme=PLAIN username_format=%u $dir/passwd
}
userdb {
  driver = static
  args = uid=mail gid=mail home=$dir/mail/%u
}
service pop3-login {
  inet_listener pop3 {
    address = 127.0.0.1
    port = $pop
  }
}
service imap-login {
  inet_listener imap {
    port = 0
  }
}
CONF
/usr/sbin/dovecot -c "$dir/dovecot.conf"
/usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$smtp" -c aiosmtpd.handlers.Mailbox "$dir/smtp" >"$dir/smtp.log" 2>&1 &
echo $! > "$dir/smtp.pid"
for _ in $(seq 50); do
  (exec 3<>"/dev/tcp/127.0.0.1/$smtp") 2>/dev/null && (exec 3<>"/dev/tcp/127.0.0.1/$pop") 2>/dev/null && exit 0
  sleep 0.2
done
echo "mail servers did not start: see $dir/dovecot.log and $dir/smtp.log" >&2
exit 1
