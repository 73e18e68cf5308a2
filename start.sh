#!/bin/bash
# Starts QuaneVel under Mono: builds if needed, writes into the (Mono) registry what an installer
# would (the kernel stand-in under <LocalMachineRegistryPath>PWBO), then runs the program with the
# arguments given. Without a display it starts a virtual one (Xvfb).
# Settings: QUANEVEL_REGISTRY (registry folder, default ~/.quanevel/registry),
# QUANEVEL_USERROLE (1..5, default 4 = administrator), QUANEVEL_USERNAME.
set -eo pipefail
root=$(cd "$(dirname "$0")" && pwd)
bin="$root/src/bin/Debug/net48"
dotnet build "$root/QuaneVel.sln" -nologo -v q >&2 || exit 1
export MONO_REGISTRY_PATH="${QUANEVEL_REGISTRY:-$HOME/.quanevel/registry}"
export MONO_IOMAP=all

# regkey PATH NAME=VALUE ... : writes the values of one key (Mono keeps a key as a folder, its
# values in values.xml; names of folders are lower case).
regkey() {
    local dir="$MONO_REGISTRY_PATH/LocalMachine/$(echo "$1" | tr '\\' '/' | tr 'A-Z' 'a-z')"
    shift
    mkdir -p "$dir"
    {
        echo "<values>"
        for pair in "$@"; do
            local name="${pair%%=*}" value="${pair#*=}"
            value=$(printf '%s' "$value" | sed 's/&/\&amp;/g; s/</\&lt;/g; s/>/\&gt;/g')
            echo "<value name=\"$name\" type=\"string\">$value</value>"
        done
        echo "</values>"
    } > "$dir/values.xml"
}

# regkey_once PATH NAME=VALUE ... : the same, only if the key is not there yet (the program may
# change what an installer wrote, e.g. disable an add-in whose load failed).
regkey_once() {
    [ -f "$MONO_REGISTRY_PATH/LocalMachine/$(echo "$1" | tr '\\' '/' | tr 'A-Z' 'a-z')/values.xml" ] || regkey "$@"
}

regkey 'Software\QuaneVel\QuaneVel\PWBO' \
    "=Kernel" \
    'PATH=$(QuaneVelPath)PWBO.dll' \
    "OBJECT=Kernel.PWBO" \
    "UserRole=${QUANEVEL_USERROLE:-4}" \
    "UserName=${QUANEVEL_USERNAME:-${USER:-$(id -un)}}"

# The stand-in add-in that supplies the project tree and the catalogue list, under the frame's own
# add-in key.
regkey_once 'Software\QuaneVel\QuaneVel\PWADDIN\{A7C1D2E3-0000-4F00-9A00-000000000000}' \
    "=Ansichten" \
    'PATH=$(QuaneVelPath)PWAddin.dll' \
    "OBJECT=AddinKernel.PWAddin" \
    "State=1" \
    "Key={A7C1D2E3-0000-4F00-9A00-000000000000}" \
    "QuaneVelVersion=4.1.0.54" \
    "Manufacturer=QuaneVel"

# An entry point into the stand-in add-in's info window (start wizard, /EP=...).
regkey_once 'Software\QuaneVel\QuaneVel\EntryPoints\{A7C1D2E3-0003-4F00-9A00-000000000003}' \
    "=Ansichten im Fenster" \
    "ADDIN={A7C1D2E3-0000-4F00-9A00-000000000000}" \
    "UITYPE=7" \
    "CONFIGSTRING=Einstiegspunkt" \
    "WINDOWTYPE=MDI"

# The device tools the catalogue scanner finds (what their installers would register).
regkey_once 'Software\QuaneVel\DeviceTools\QuaneVel.HartComm' "Id={6A1F3C20-0001-4B7E-9C10-000000000001}" \
    "Name=HART Communication" "Vendor=QuaneVel" "Group=Communication" "Description=Modem for HART field devices" \
    "Supports=HART" "UseCases=1,2,3,4,5,6"
regkey_once 'Software\QuaneVel\DeviceTools\Acme.PT100' "Id={6A1F3C20-0002-4B7E-9C10-000000000002}" \
    "Name=Pressure Transmitter PT 100" "Vendor=Acme" "Group=Pressure" "Description=Pressure transmitter with HART" \
    "Requires=HART" "UseCases=1,2,3,4,5,6"
regkey_once 'Software\QuaneVel\DeviceTools\Acme.TT200' "Id={6A1F3C20-0003-4B7E-9C10-000000000003}" \
    "Name=Temperature Transmitter TT 200" "Vendor=Acme" "Group=Temperature" "Description=Temperature transmitter with HART" \
    "Requires=HART" "UseCases=1,2,3,4,5,6"
regkey_once 'Software\QuaneVel\DeviceTools\QuaneVel.Service' "Id={6A1F3C20-0004-4B7E-9C10-000000000004}" \
    "Name=Service Tool" "Vendor=QuaneVel" "Group=Service" "Description=Hidden service entry" \
    "Requires=HART" "UseCases=1,2,3" "Private=1"

# The project window (left) and the device catalogue window (right) are docked windows.
regkey 'Software\QuaneVel\QuaneVel\PWPO\Controls\{6CFE2534-1F78-4b30-AC8F-0A89CAAD974E}' \
    "Dockable=1" "Position=260x400+0+0;3" "Resizable=1"
regkey 'Software\QuaneVel\QuaneVel\PWPO\Controls\{4D7C5625-6687-4dc5-A7F8-B6D5EBDF045C}' \
    "Dockable=1" "Position=300x400+0+0;4" "Resizable=1"

if [ -z "$DISPLAY" ]; then
    exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$bin/QuaneVel.exe" "$@"
fi
exec mono "$bin/QuaneVel.exe" "$@"
