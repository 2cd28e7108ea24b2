#!/bin/bash
# Runs a command beside AltaWeb's stand-ins: writes its settings into Mono's registry, maps
# smtp.1and1.es to this machine, builds the program and the stand-ins, starts the SQL Server
# stand-in (127.0.0.1:1433) and the SMTP one (127.0.0.1:465, mail into stubs/mail), runs the
# command, then stops them.  Usage: bash stubs/run.sh COMMAND...
set -e
cd "$(dirname "$0")/.."
registry() { # folder, value name, value
  mkdir -p "$1"
  printf '<values>\n<value name="%s"\ntype="string">%s</value>\n</values>\n' "$2" "$3" > "$1/values.xml"
}
registry ~/.mono/registry/CurrentUser/software/consoft/farmatic/settings/lastlogin ConnectionStringADO \
  "Data Source=127.0.0.1,1433;Initial Catalog=Farmatic;User ID=sa;Password=stub"
registry /etc/mono/registry/LocalMachine/software/consoft/farmatic/1.0 Serial 12345678
grep -q ' smtp.1and1.es$' /etc/hosts || echo '127.0.0.1 smtp.1and1.es' >> /etc/hosts
if [ ! -f stubs/smtp.pfx ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=smtp.1and1.es -keyout stubs/smtp.key -out stubs/smtp.crt 2>/dev/null
  openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -passout pass: \
    -inkey stubs/smtp.key -in stubs/smtp.crt -out stubs/smtp.pfx
fi
for project in src/AltaWeb.vbproj stubs/SqlServer/SqlServer.vbproj stubs/SmtpServer/SmtpServer.vbproj; do
  dotnet build -nologo -v q -clp:NoSummary "$project"
done
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe stubs/pharmacy.sql &
sql=$!
mono stubs/SmtpServer/bin/Debug/net48/SmtpServer.exe stubs/smtp.pfx stubs/smtp-accounts.txt stubs/mail &
smtp=$!
trap 'kill $sql $smtp' EXIT
for port in 1433 465; do
  until (: > /dev/tcp/127.0.0.1/$port) 2>/dev/null; do sleep 0.2; done
done
"$@"
