#!/bin/bash
# Starts everything as start.sh does, then runs the tests against the served page.
set -e
cd "$(dirname "$0")"
bash ./start.sh
dotnet test tests
