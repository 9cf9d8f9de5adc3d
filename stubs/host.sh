# Stand-in for the Windows host the program expects, sourced by the start script and the tests.
# host_build builds both parts and the MCI stand-in; host_layout DIR lays out what the program
# looks for (machine registry with the codecs, PROCESSOR_IDENTIFIER, MONO_IOMAP, /avisynth.dll,
# /vobsub.dll, the tools under their Windows names in DIR, the addresses the About dialog opens,
# PATH, libwinmm.so) for a program that runs from DIR.
STUBS=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
ROOT=$(dirname "$STUBS")
PROGRAM_DIR=$ROOT/001_aviNET/src/bin/Debug/net48
HOST=${AVINET_HOST:-$ROOT/.host}

host_build() {
    dotnet build "$ROOT/001_aviNET/src/aviNET.vbproj" -nologo -v q || return 1
    dotnet build "$ROOT/002_indexNET/src/indexNET.vbproj" -nologo -v q || return 1
    gcc -shared -fPIC -O2 -o "$PROGRAM_DIR/libwinmm.so" "$STUBS/winmm/winmm.c"
}

# A registry key as Mono keeps it: a folder of the lower-case key path holding values.xml.
host_key() {
    local dir="$1/$(echo "$2" | tr 'A-Z\\' 'a-z/')"
    shift 2
    mkdir -p "$dir"
    {
        echo '<values>'
        while [ $# -gt 1 ]; do echo "  <value name=\"$1\" type=\"string\">$2</value>"; shift 2; done
        echo '</values>'
    } > "$dir/values.xml"
}

host_layout() {
    local dir=$1
    export MONO_IOMAP=all
    export MONO_REGISTRY_PATH=$HOST/registry
    export AVINET_HOST=$HOST
    export PATH=$HOST/shell:$STUBS/bin:$PATH
    export PROCESSOR_IDENTIFIER=${PROCESSOR_IDENTIFIER:-"$(uname -m) Family $(awk -F': ' '/^cpu family/{print $2; exit}' /proc/cpuinfo) Model $(awk -F': ' '/^model\t/{print $2; exit}' /proc/cpuinfo)"}
    local user=${HOME:-/root}/.mono/registry/CurrentUser
    # The machine: codecs registered as Video for Windows drivers, the processor as Windows lists it.
    host_key "$HOST/registry/LocalMachine" 'Software\Microsoft\Windows NT\CurrentVersion\Drivers32' \
        vidc.XVID xvidvfw.dll vidc.DIVX divx.dll
    [ -f "$HOST/registry/LocalMachine/hardware/description/system/centralprocessor/0/values.xml" ] ||
        host_key "$HOST/registry/LocalMachine" 'HARDWARE\DESCRIPTION\System\CentralProcessor\0' \
            ProcessorNameString "$(awk -F': ' '/^model name/{print $2; exit}' /proc/cpuinfo)" \
            '~mhz' "$(awk -F': ' '/^cpu MHz/{printf "%d", $2; exit}' /proc/cpuinfo)"
    # The codecs' own settings keys, which their installers create and mod_CODEC writes into.
    [ -d "$user/software/gnu/xvid" ] || host_key "$user" 'Software\GNU\XviD'
    [ -d "$user/software/divxnetworks/divx4windows/state" ] || host_key "$user" 'Software\DivXNetworks\DivX4Windows\State' '' settings
    # AviSynth and VobSub are found by their DLLs in the (empty) system folder.
    touch /avisynth.dll /vobsub.dll
    cp -f "$PROGRAM_DIR/libwinmm.so" "$dir/" 2>/dev/null || true
    # The tools, under the relative Windows names the program starts them by.
    host_tool "$dir" DGIndex DGIndex.exe "$STUBS/DGIndex/DGIndex.exe"
    for tool in "$STUBS"/Files/*.exe; do host_tool "$dir" Files "$(basename "$tool")" "$tool"; done
    # Mono here never reaches xdg-open for an address (its shell-execute gives up after looking
    # the address up as a program), so each address the About dialog opens is such a program.
    local address
    for address in 'http://www.vendor.example' 'mailto:contact@vendor.example' \
        'https://www.paypal.com/xclick/business=contact%40vendor.example&no_note=1&tax=0&currency_code=GBP'; do
        mkdir -p "$(dirname "$HOST/shell/$address")"
        ln -sf "$STUBS/browser" "$HOST/shell/$address"
    done
}

# Mono looks a tool such as Files\lame.exe up under its literal name in the current folder, then
# starts it as Files/lame.exe under the working folder: both names lead to the stand-in.
host_tool() {
    mkdir -p "$1/$2"
    ln -sf "$4" "$1/$2/$3"
    ln -sf "$4" "$1/$2\\$3"
}
