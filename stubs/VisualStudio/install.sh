#!/usr/bin/env bash
# Installs the IDE stand-in as Visual Studio 2015 with the connector's (007) extension enabled, in
# Mono's file registry:
#   <IDE folder>/Common7/IDE: devenv.pkgdef (the extension folders) and Extensions/ with the
#     extension's manifest at the given version (default 1.0);
#   HKLM (under $MONO_REGISTRY_PATH, else Mono's /etc/mono/registry): the IDE's setup keys;
#   HKCU (under $HOME/.mono/registry): the extension among the IDE's enabled extensions.
# The connector then finds devenv.exe in that folder and makes the IDE with CreateObject.
# Usage: install.sh <IDE folder> [extension version]
set -euo pipefail
ide=$(realpath -m "${1:?usage: install.sh <IDE folder> [extension version]}")
version=${2:-1.0}
id=QDV_MacrosVsPackage.73ac19ad-7a25-4784-b0d1-68cae7256690
ext="$ide/Common7/IDE/Extensions/QDV/QdvMacros/$version"

# key <registry folder> <key path, lower case> <name> <value> [<name> <value>...]: writes the key's values.
key() {
  local dir="$1/$2"; shift 2
  mkdir -p "$dir"
  { echo "<values>"
    while [ $# -gt 0 ]; do printf '<value name="%s" type="string">%s</value>\n' "$1" "$2"; shift 2; done
    echo "</values>"; } > "$dir/values.xml"
}

mkdir -p "$ext"
cat > "$ide/Common7/IDE/devenv.pkgdef" <<'PKGDEF'
[$Initialization$]
"ApplicationExtensionsFolder"="$RootFolder$\Common7\IDE\Extensions"
"UserExtensionsRootFolder"="$AppDataLocalFolder$\Extensions"
"PkgDefSearchPath"="$ApplicationExtensionsFolder$;$RootFolder$\Common7\IDE\CommonExtensions"
PKGDEF
cat > "$ext/extension.vsixmanifest" <<MANIFEST
<?xml version="1.0" encoding="utf-8"?>
<Vsix Version="1.0.0" xmlns="http://schemas.microsoft.com/developer/vsx-schema/2010">
  <Identifier Id="$id">
    <Name>QDV macros</Name>
    <Version>$version</Version>
  </Identifier>
</Vsix>
MANIFEST

machine="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/microsoft/visualstudio"
key "$machine" 14.0/setup/vs EnvironmentPath "$ide/Common7/IDE/devenv.exe" EnvironmentDirectory "$ide/Common7/IDE/"
key "$machine" sxs/vs7 14.0 "$ide/"
key "$HOME/.mono/registry/CurrentUser/software/microsoft/visualstudio" 14.0/extensionmanager/enabledextensions "$id,$version" "$ext"
echo "Visual Studio 2015 stand-in installed in $ide"
