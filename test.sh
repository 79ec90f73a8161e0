#!/bin/bash
# Starts the site (start.sh), then builds and runs every test of the solution against it.
set -e
cd "$(dirname "$0")"
bash start.sh
export SITE_URL=${SITE_URL:-http://localhost:${PORT:-8080}}
MONO_IOMAP=all dotnet test QualaRia.slnx
