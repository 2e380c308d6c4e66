#!/bin/bash
# Builds the page, starts the site on a fresh data set, runs the tests against it and stops it.
set -e
cd "$(dirname "$0")"
./start.sh
trap ./stop.sh EXIT
dotnet test tests
