#!/bin/sh
# Builds the program and its stand-ins, points HKLM\SOFTWARE\Pelronor (CoreSTR, InstallSTR) at
# the stand-ins' folder and starts the program on Mono, under Xvfb when there is no display.
# Arguments are passed on: ./run.sh /indc_all
set -e
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/MilestoneArchiver.slnx" -nologo -v q >/dev/null
key=/etc/mono/registry/LocalMachine/software/pelronor
mkdir -p "$key"
cat > "$key/values.xml" <<XML
<values>
<value name="CoreSTR" type="string">$here/stubs/bin/</value>
<value name="InstallSTR" type="string">$here/stubs/bin/</value>
</values>
XML
export MONO_IOMAP=all PATH="$here/stubs/path:$PATH"
if [ -z "$DISPLAY" ]; then set -- xvfb-run -a mono "$here/src/bin/Debug/net48/MilestoneArchiver.exe" "$@"
else set -- mono "$here/src/bin/Debug/net48/MilestoneArchiver.exe" "$@"; fi
exec "$@"
