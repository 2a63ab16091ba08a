#!/usr/bin/env bash
# Builds everything and runs all tests under Mono and Xvfb; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
dotnet build ImageProWebViewer.slnx -nologo -v q || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
export LD_LIBRARY_PATH="$PWD/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" no_proxy=127.0.0.1,localhost NO_PROXY=127.0.0.1,localhost
unset http_proxy HTTP_PROXY
# One process an assembly, each in the runner's own application domain: Windows Forms under Mono
# stays in the domain it started in.
rc=0
rm -f bin/*.Tests.xml
for tests in bin/*.Tests.dll; do
  xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$tests" -noshadow -noappdomain -parallel none -xml "${tests%.dll}.xml" "$@" || rc=1
done
count() { cat bin/*.Tests.xml 2>/dev/null | grep -o '<assembly [^>]*' | grep -o " $1=\"[0-9]*\"" | tr -dc '0-9\n' | awk '{ s += $1 } END { print s + 0 }'; }
passed=$(count passed)
failed=$(count failed)
echo "${passed:-0} passed, ${failed:-0} failed"
exit $rc
