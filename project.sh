#!/usr/bin/env bash
# The project's one script: installs what this machine lacks, builds the solution, runs the tests
# and the examples under Mono.
#   ./project.sh test                         install, build, run every test
#   ./project.sh report "<error>" "<office>"  example: the error-log support report (part 001)
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
ROOT=$PWD
CONF=Release
RUNNER="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"

install() {
  local need=()
  command -v mono >/dev/null || need+=(mono-devel)
  command -v Xvfb >/dev/null || need+=(xvfb)
  [ -e /usr/lib/libgdiplus.so ] || [ -e /usr/lib/libgdiplus.so.0 ] || need+=(libgdiplus)
  if [ ${#need[@]} -gt 0 ]; then
    local sudo=; [ "$(id -u)" = 0 ] || sudo=sudo
    $sudo apt-get update -qq
    DEBIAN_FRONTEND=noninteractive $sudo apt-get install -y -qq "${need[@]}" >/dev/null
  fi
}

build() {
  install
  dotnet build Project.sln -c $CONF -nologo -v q -clp:ErrorsOnly
}

out() { echo "$ROOT/$1/bin/$CONF/net48/$2"; }

run_tests() {
  local rc=0
  for t in tests/*/; do
    t=${t%/}; t=${t#tests/}
    mono "$RUNNER" "$(out tests/$t $t.dll)" -nologo -noshadow || rc=1
  done
  return $rc
}

case "${1:-test}" in
  test) build; run_tests ;;
  report) shift; build >/dev/null; mono "$(out examples/ErrorLogReport ErrorLogReport.exe)" "$@" ;;
  *) echo "usage: $0 test|report" >&2; exit 2 ;;
esac
