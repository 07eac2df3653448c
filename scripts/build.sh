#!/usr/bin/env bash
# Builds every part and the tests, then assembles the web root at ./webroot.
set -e
cd "$(dirname "$0")/.."
status=0
dotnet build Alravia.sln -nologo -v q || status=$?

# Core and the Admin UI are built here until they are in Alravia.sln; a failure leaves them out.
built=""
for p in 002_AlraviaCore/src/AlraviaCore.vbproj 001_AlraviaAdminUI/src/AlraviaAdminUI.vbproj; do
  if grep -q "$(basename "$p")" Alravia.sln || dotnet build "$p" -nologo -v q; then
    built="$built $(dirname "$p")"
  else
    echo "build.sh: $p does not build yet; the web root goes without it" >&2
  fi
done

# The web root: the public site's files, the admin's files, and bin/ with the assemblies and
# their dependencies (from the last part that built: Admin, else Core, else Rss). Only files newer than
# the web root's copies are copied, so a build that changed nothing does not restart the application.
mkdir -p webroot/bin
cp -ru 002_AlraviaCore/web/. webroot/
cp -ru 001_AlraviaAdminUI/web/. webroot/
bin=003_AlraviaSyndicationRss/src/bin/Debug/net48
for d in $built; do bin=$d/bin/Debug/net48; done
cp -u "$bin"/*.dll webroot/bin/
# Folders the settings name: site masters and controls, uploads, logs, theme manifests.
mkdir -p webroot/Masters webroot/Controls webroot/uploads webroot/logs webroot/App_Data/ThemeManifests
echo "build.sh: web root assembled at ./webroot (bin from $bin)"
exit $status
