#!/usr/bin/env bash
# Stands in for the analyser product's installer. It builds the install folder <installdir>
# (bin/ with the qaw driver stand-in, personalities/ with the compiler personalities, help/),
# registers both products (QAC 8.2, QACPP 3.1) at that folder under HKLM as
# VSObvitorEnv.GetListKeys/GetPathFromVer read them, sets the web browser command that
# VSObvitorEnv.SetObvitorEnv reads (HKCR\HTTP\shell\open\command), and writes the analyser path and
# version and the add-in's own folder (AddinPath) into the add-in's init file
# <add-in install>/bin/QAVSAddin.ini, as an installer would.
# Usage: register.sh <installdir> [<add-in install folder, default out/>]
# Mono keeps the registry in files: $MONO_REGISTRY_PATH, else /etc/mono/registry; one folder per
# key, names in lower case (Mono lower-cases the names it opens), values in values.xml.
set -eu
[ $# -ge 1 ] || { echo "usage: $0 <installdir> [<add-in install folder>]" >&2; exit 1; }
root=$(cd "$(dirname "$0")/../.." && pwd)
mkdir -p "$1"
install=$(cd "$1" && pwd)
addin=$(cd "${2:-$root/out}" && pwd)
qacver=8.2
qacppver=3.1

mkdir -p "$install/bin" "$install/personalities" "$install/help" "$install/include"
cp "$addin/bin/qaw.exe" "$install/bin/"
# One compiler personality per product and Visual Studio version (the names GetCompilerPersonality
# asks for): the compiler's include folder and predefined macros.
for vs in 05:1400 08:1500 10:1600; do
  printf -- '-i "%s"\n-d "_WIN32"\n-d "_MSC_VER=%s"\n' "$install/include" "${vs#*:}" > "$install/personalities/qaccmp${vs%:*}.p_c"
  printf -- '-si "%s"\n-sd "_WIN32"\n-sd "_MSC_VER=%s"\n' "$install/include" "${vs#*:}" > "$install/personalities/qacppcmp${vs%:*}.p_c"
done

store=${MONO_REGISTRY_PATH:-/etc/mono/registry}
mkdir -p "$store" 2>/dev/null && [ -w "$store" ] || { echo "$store is not writable: export MONO_REGISTRY_PATH=<writable folder> for this script and the runs" >&2; exit 1; }
value() { # <key folder> <value name> <string>
  mkdir -p "$1"
  printf '<values>\n<value name="%s"\ntype="string">%s</value>\n</values>' "$2" "$3" > "$1/values.xml"
}
# Keys of the library's resources QACKEY and QACPPKEY (SOFTWARE\ELRIFEN\QAC\, ...\QACPP\).
value "$store/LocalMachine/software/elrifen/qac/$qacver" Path "$install"
value "$store/LocalMachine/software/elrifen/qacpp/$qacppver" Path "$install"
# SetObvitorEnv keeps the command up to its first "." and adds "exe".
value "$store/ClassesRoot/http/shell/open/command" "" '"/usr/bin/x-www-browser.exe" "%1"'

ini="$addin/bin/QAVSAddin.ini"
setkey() { # <key> <value>: the shipped init file holds every key, with an empty value
  sed -i "s|<add key=\"$1\" value=\"[^\"]*\"|<add key=\"$1\" value=\"$2\"|" "$ini"
}
setkey QACPath "$install"
setkey QACVersion "$qacver"
setkey QACPPPath "$install"
setkey "QAC++Version" "$qacppver"
setkey AddinPath "$addin"
echo "Registered QAC $qacver and QACPP $qacppver at $install (registry $store, add-in $addin)"
