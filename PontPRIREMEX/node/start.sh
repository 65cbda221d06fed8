#!/usr/bin/env bash
# Starts the Node.js host (index.js) on the given paths. It builds the bridge, installs edge-js,
# compiles the MonoEmbedding.exe that edge-js's install leaves out, and preloads Mono's runtime so
# that file access from .NET works under Node.
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
dotnet build "$here/../src/PontPRIREMEX.csproj" -nologo -v q
[ -d "$here/node_modules/edge-js" ] || npm install --prefix "$here" --no-audit --no-fund
edge="$here/node_modules/edge-js"
[ -f "$edge/build/Release/MonoEmbedding.exe" ] || (cd "$edge" && mcs -sdk:4.5 -target:exe -out:build/Release/MonoEmbedding.exe src/mono/*.cs src/common/*.cs)
LD_PRELOAD="$(pkg-config --variable=libdir mono-2)/libmonosgen-2.0.so.1" exec node "$here/index.js" "$@"
