#!/usr/bin/env bash
# The project's one script: installs what this machine lacks, builds the solution, runs the tests
# and the examples under Mono.
#   ./project.sh test                         install, build, run every test
#   ./project.sh report "<error>" "<office>"  example: the error-log support report (part 001)
#   ./project.sh attest <member ID> <password>   example: the attestation client against its stand-in (part 005)
#   ./project.sh login <user ID> <password> <terminal>  example: the login logic on the SQL Server stand-in (part 004)
#   ./project.sh ui                           example: the function-key bar and the login-group dialog (part 005)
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
  command -v xdotool >/dev/null || need+=(xdotool)
  [ -e /usr/include/X11/Xlib.h ] || need+=(libx11-dev)
  command -v gcc >/dev/null || need+=(gcc)
  ldconfig -p | grep -q 'libsqlite3.so.0 ' || need+=(libsqlite3-0)
  [ -e /usr/lib/libgdiplus.so ] || [ -e /usr/lib/libgdiplus.so.0 ] || need+=(libgdiplus)
  if [ ${#need[@]} -gt 0 ]; then
    local sudo=; [ "$(id -u)" = 0 ] || sudo=sudo
    $sudo apt-get update -qq
    DEBIAN_FRONTEND=noninteractive $sudo apt-get install -y -qq "${need[@]}" >/dev/null
  fi
}

build() {
  install
  gcc -shared -fPIC -O2 -o stubs/user32/libuser32.so stubs/user32/user32.c -lX11
  dotnet build Project.slnx -c $CONF -nologo -v q -clp:ErrorsOnly
}

out() { echo "$ROOT/$1/bin/$CONF/net48/$2"; }

# Windows need a display: start Xvfb where none is set.
display() {
  if [ -z "${DISPLAY:-}" ]; then
    local n=$((90 + RANDOM % 100))
    Xvfb :$n -screen 0 1024x768x24 -nolisten tcp >/dev/null 2>&1 &
    XVFB=$!
    trap 'kill $XVFB ${SQLPID:-} 2>/dev/null' EXIT
    export DISPLAY=:$n
    sleep 1
  fi
}

free_port() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])'; }

# The SQL Server stand-in on a free port with a fresh data folder; SQLSERVER_STANDIN names it
# ("127.0.0.1,<port>") for the programs and tests that connect to it.
start_sqlserver() {
  local port; port=$(free_port)
  rm -rf "$ROOT/.data/sqlserver"
  mono "$(out stubs/SqlServer SqlServerStandIn.exe)" "$port" "$ROOT/.data/sqlserver" >/dev/null &
  SQLPID=$!
  trap 'kill $SQLPID ${XVFB:-} 2>/dev/null' EXIT
  export SQLSERVER_STANDIN="127.0.0.1,$port"
  sleep 1
}

run_tests() {
  display
  start_sqlserver
  local rc=0
  for t in tests/*/; do
    t=${t%/}; t=${t#tests/}
    timeout 900 mono "$RUNNER" "$(out tests/$t $t.dll)" -nologo -noshadow -parallel none || rc=1
  done
  return $rc
}

case "${1:-test}" in
  test) build; run_tests ;;
  report) shift; build >/dev/null; mono "$(out examples/ErrorLogReport ErrorLogReport.exe)" "$@" ;;
  attest) shift; build >/dev/null
    port=$(free_port)
    mono "$(out stubs/AttestationService AttestationService.exe)" "$port" &
    svc=$!
    trap 'kill $svc 2>/dev/null' EXIT
    sleep 1
    mono "$(out examples/AttestationDemo AttestationDemo.exe)" "http://127.0.0.1:$port/webservice/login/attestation.asmx" "$@" ;;
  login) shift; build >/dev/null; start_sqlserver
    mono "$(out examples/LoginDemo LoginDemo.exe)" "$@" ;;
  ui) build >/dev/null
    if [ -n "${DISPLAY:-}" ]; then exec mono "$(out examples/FunctionKeyDemo FunctionKeyDemo.exe)"; fi
    # No display: run it under Xvfb and press its keys with xdotool.
    display
    mono "$(out examples/FunctionKeyDemo FunctionKeyDemo.exe)" &
    app=$!
    sleep 4
    for k in F2 shift+F2 F5 space F12; do
      xdotool windowfocus --sync "$(xdotool search --onlyvisible --name . | tail -1)" 2>/dev/null || true
      xdotool key $k; sleep 1.5
    done
    wait $app ;;
  *) echo "usage: $0 test|report|attest|login|ui" >&2; exit 2 ;;
esac
