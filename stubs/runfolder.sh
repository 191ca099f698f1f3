#!/usr/bin/env bash
# Lays out FOLDER, where the Outlook stand-in runs the add-in, outside the project's folders (a folder named with
# "C:" or backslashes inside a project folder breaks the build). Run after the build. Under Mono a Windows path is
# one file name, so the folder holds what the add-in looks for under those names: the folder "C:\7-zip mail\",
# both archivers as "C:\Program Files\7-Zip\7zG.exe" and "C:\Program Files\WinRAR\WinRAR.exe" (File.Exists and
# Process.Start) and under the same names with slashes, the browser under each address that the add-in opens,
# and Signatures/ for Outlook's signatures.
set -euo pipefail
stubs=$(cd "$(dirname "$0")" && pwd)
run=${1:?usage: runfolder.sh FOLDER}
out=bin/Debug/net48
mkdir -p "$run/C:\\7-zip mail\\" "$run/Signatures"
cp "$stubs/../src/$out"/* "$run/"
cp "$stubs/Host/$out"/* "$run/"
for archiver in 'C:\Program Files\7-Zip\7zG.exe' 'C:\Program Files\WinRAR\WinRAR.exe'; do
  install -D -m 755 "$stubs/Archiver/$out/Archiver.exe" "$run/$archiver"
  install -D -m 755 "$stubs/Archiver/$out/Archiver.exe" "$run/${archiver//\\//}"
done
for address in $(grep -ohE 'Process\.Start\("http://[^"]+' "$stubs"/../src/*.vb | cut -d'"' -f2); do
  install -D -m 755 "$stubs/Browser/$out/Browser.exe" "$run/${address/\/\//\/}"
done
