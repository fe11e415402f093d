#!/usr/bin/env bash
# Stand-in for the file types of the Windows registry (host data): writes a few extension keys of
# HKEY_CLASSES_ROOT as Windows holds them (a default value, and PerceivedType or Content Type)
# into Mono's emulated registry, /etc/mono/registry/ClassesRoot (run it as root), where the
# program's FileTypesReadRegistry reads them for the Type column of the CSV export.
set -e
root=/etc/mono/registry/ClassesRoot
key() { # extension, default value, name of the second value, second value
  mkdir -p "$root/$1"
  printf '<values>\n<value name=""\ntype="string">%s</value>\n<value name="%s"\ntype="string">%s</value>\n</values>\n' \
    "$2" "$3" "$4" > "$root/$1/values.xml"
}
key .txt txtfile PerceivedType text
key .png pngfile PerceivedType image
key .html htmlfile "Content Type" text/html
