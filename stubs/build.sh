#!/bin/sh
# Builds the card-reader stand-ins into the folder given, where Mono finds them beside
# AppIdentityID.exe: libsdtapi.so, libWltRS.so, libcardapi3.so and libRdCard.so.
set -e
src=$(dirname "$0")
out=${1:?usage: build.sh OUTPUT_FOLDER}
mkdir -p "$out"
for lib in sdtapi WltRS cardapi3 RdCard; do
    gcc -shared -fPIC -O2 -o "$out/lib$lib.so" "$src/$lib.c" -ldl
done
