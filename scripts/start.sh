#!/usr/bin/env bash
# Installs what is missing, builds, prepares the database and serves the site in the foreground.
set -e
cd "$(dirname "$0")/.."
bash scripts/install.sh
bash scripts/build.sh || echo "start.sh: the build reported errors (see above); serving what was built" >&2
bash scripts/db.sh
echo "Public site: http://127.0.0.1:8080/  (a host shows the website that has it as a domain)"
echo "Admin:       http://127.0.0.1:8080/Admin/Host/WebsiteInformation.aspx"
exec bash scripts/serve.sh
