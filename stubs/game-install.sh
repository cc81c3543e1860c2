#!/usr/bin/env bash
# Stand-in for the game's install, which this program only reads from: lays out in folder DIR
# the registry entry that Form1_Load opens and the layer strips and frames that Form1 loads,
# each under the name that Form1.vb gives it, as placeholder art (24-bit BMP, pure green
# background). The install folder is DIR/game; run the program with MONO_REGISTRY_PATH=DIR/registry.
# Under Mono only / separates folders, so DIR/game\gfx\portraits\file.bmp is one file name in DIR.
# Usage: stubs/game-install.sh DIR
set -euo pipefail
IFS=$'\n'
form="$(cd "$(dirname "$0")/.." && pwd)/src/Form1.vb"
mkdir -p "$1"
cd "$1"

files=$(grep -o 'Image.FromFile(gamepath & "[^"]*' "$form" | cut -d'"' -f2)
strips=$(grep -v frame_ <<<"$files")
frames=$(grep frame_ <<<"$files")
install=$PWD/game

# The registry: one folder a key, names lower-case, and the install path as its value "path".
key=$(grep -o 'OpenSubKey("[^"]*' "$form" | cut -d'"' -f2 | tr 'A-Z' 'a-z' | sed 's/\\\+/\//g')
mkdir -p "registry/LocalMachine/$key"
echo "<values><value name=\"path\" type=\"string\">$install</value></values>" > "registry/LocalMachine/$key/values.xml"

# Each strip holds four 128x128 tiles of one flat shape; the layer sets the colour and the shape,
# the tile its shade, the dark sets are darker and the female sets redder.
declare -A colour=([heads]="230 190 150" [eyes]="40 90 200" [noses]="200 120 90" [mouths]="200 30 60"
  [hairs]="130 80 30" [ears]="240 160 120" [misc]="120 40 140")
declare -A shape=([heads]="ellipse 64,70 38,48 0,360" [eyes]="rectangle 42,52 56,60 rectangle 72,52 86,60"
  [noses]="rectangle 60,62 68,82" [mouths]="rectangle 48,92 80,98" [hairs]="rectangle 22,14 106,36"
  [ears]="ellipse 24,70 6,12 0,360 ellipse 104,70 6,12 0,360" [misc]="rectangle 88,84 94,90")
for strip in $strips; do
  layer=${strip##*_}
  layer=${layer%.bmp}
  IFS=" " read -r r g b <<<"${colour[$layer]}"
  case $strip in *dark_*) r=$((r * 6 / 10)) g=$((g * 5 / 10)) b=$((b * 4 / 10)) ;; esac
  case $strip in *_fem_*) r=$(((r + 255) / 2)) ;; esac
  draw=()
  for t in 0 1 2 3; do
    s=$((10 - 2 * t))
    draw+=(-fill "rgb($((r * s / 10)),$((g * s / 10)),$((b * s / 10)))" -draw "translate $((128 * t)),0 ${shape[$layer]}")
  done
  convert -size 512x128 xc:'rgb(0,255,0)' +antialias "${draw[@]}" -type TrueColor "BMP3:$install$strip"
done

# Frames: a border set in from the edge, so that pixel (1,1) stays green.
n=0
for frame in $frames; do
  n=$((n + 1))
  convert -size 128x128 xc:'rgb(0,255,0)' +antialias -fill none -strokewidth 6 \
    -stroke "rgb($((60 * n)),$((200 - 50 * n)),40)" -draw 'rectangle 6,6 121,121' -type TrueColor "BMP3:$install$frame"
done
