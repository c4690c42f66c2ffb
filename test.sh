#!/usr/bin/env bash
# Installs what is missing, builds every project and runs every test assembly under Mono, with a
# display from Xvfb. Ends with "N passed, N failed"; exits non-zero on a failure or when none ran.
set -u
cd "$(dirname "$0")"
bash .ci/install.sh || exit 1
dotnet build All.slnx -nologo -v q || exit 1
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="${packages%/}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
rm -f test-results.xml
xvfb-run -a -s "-screen 0 1024x768x24" mono "$runner" */tests/bin/Debug/net48/*.Tests.dll -noshadow -xml test-results.xml
[ -f test-results.xml ] || { echo "0 passed, 0 failed"; exit 1; }
read -r passed failed < <(grep -o '<assembly [^>]*>' test-results.xml | awk '
  { for (i = 1; i <= NF; i++) { split($i, kv, "="); gsub(/"/, "", kv[2])
      if (kv[1] == "passed") p += kv[2]; if (kv[1] == "failed" || kv[1] == "errors") f += kv[2] } }
  END { print p + 0, f + 0 }')
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ]
