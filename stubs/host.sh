#!/usr/bin/env bash
# Stand-in host: lays out in DIR what the hotfix finds on a machine where the application is installed,
# then starts the wrapper from its package folder. It is no part of the hotfix.
#   DIR/registry  Mono's registry (MONO_REGISTRY_PATH) with the values Form1.vb reads
#   DIR/install   the install folder: gacutil.exe (hands on to Mono's own gacutil, with the GAC in DIR/gac),
#                 regasm.exe (the Recorder stand-in), and a culture subfolder with the LicProvider
#                 resources and the AttachFile plugin
#   DIR/package   the hotfix package: the wrapper, LicensingService.exe (the Recorder stand-in) and
#                 placeholders under the payload's file names, since the maker's own files can't be had:
#                 empty ones, but strong-named assemblies of version 9.1.162.0 for the ones it GACs,
#                 built once into stubs/bin/gac
# Usage: host.sh DIR [layout|start]; both steps when none is named. Build src and stubs/Recorder first.
# HOST_VERSION, HOST_PRODUCT and HOST_LANGUAGE change the registry values.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p "$1"
dir=$(cd "$1" && pwd)
if [ "$2" != start ]; then
    reg=$dir/registry/LocalMachine/software/act
    mkdir -p "$reg/act7updater" "$reg/install" "$dir/install/en-US" "$dir/package"
    echo "<values><value name=\"LastAppliedUpdateVersion\" type=\"string\">${HOST_VERSION:-9.1.162.0}</value></values>" > "$reg/act7updater/values.xml"
    echo "<values><value name=\"ProductID\" type=\"string\">${HOST_PRODUCT:-Premium}</value><value name=\"InstallPath\" type=\"string\">$dir/install</value><value name=\"Language\" type=\"string\">${HOST_LANGUAGE:-US}</value></values>" > "$reg/install/values.xml"
    printf '#!/bin/sh\nexec mono %s -root %s "$@"\n' "$(dpkg -L mono-4.0-gac | grep '/gacutil\.exe$')" "$dir/gac" > "$dir/install/gacutil.exe"
    chmod +x "$dir/install/gacutil.exe"
    cp "$root/stubs/Recorder/bin/Debug/net48/Recorder.exe" "$dir/install/regasm.exe"
    cp "$root/stubs/Recorder/bin/Debug/net48/Recorder.exe" "$dir/package/LicensingService.exe"
    cp "$root"/src/bin/Debug/net48/*.{exe,dll,config} "$dir/package/"
    touch "$dir"/install/en-US/Act.{Shared.LicProvider.resources,UI.InternetExplorer.Plugins.AttachFile}.dll
    gac=$root/stubs/bin/gac
    if [ ! -d "$gac" ]; then
        mkdir -p "$gac.part" && cd "$gac.part"
        sn -q -k key.snk
        echo '[assembly: System.Reflection.AssemblyVersion("9.1.162.0")]' > version.cs
        for name in {,policy.{7.0,7.1,7.2,7.3,7.4,8.0,8.1,8.2,9.0,9.1}.}Act.{Shared.LicProvider,Shared.Utilities,UI.WordProcessor,Office.Addin}; do
            mcs -target:library -keyfile:key.snk -out:$name.dll version.cs
        done
        mv "$gac.part" "$gac"
    fi
    cd "$dir/package"
    touch PSIClient.dll Act.Hotfix.dll EmailShared.dll ActOut.ame
    cp "$gac"/*.dll .
    for locale in en-au en-ie en-jm en-ca en-gb; do
        mkdir -p $locale
        touch $locale/Act.{Shared.LicProvider,UI.WordProcessor}.resources.dll
    done
fi
if [ "$2" != layout ]; then
    cd "$dir/package"
    MONO_REGISTRY_PATH=$dir/registry MONO_IOMAP=all exec mono HotFixWrapper.exe
fi
