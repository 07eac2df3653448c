#!/usr/bin/env bash
# Serves ./webroot (made by scripts/build.sh): fastcgi-mono-server4 on 127.0.0.1:9090 behind
# nginx on 127.0.0.1:8080 (scripts/nginx.conf). Logs and pid files go to ./.run/.
#   serve.sh start   runs both in the background and waits until the site answers
#   serve.sh stop    stops them
#   serve.sh         runs in the foreground (Ctrl+C stops both)
set -e
cd "$(dirname "$0")/.."
ROOT=$(pwd)
RUN=$ROOT/.run
URL=http://127.0.0.1:8080
export MONO_IOMAP=all

stop() {
  for f in "$RUN/mono.pid" "$RUN/nginx.pid"; do
    if [ -f "$f" ]; then
      pid=$(cat "$f")
      kill "$pid" 2>/dev/null || true
      for i in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
      rm -f "$f"
    fi
  done
}

launch() {
  stop
  mkdir -p "$RUN"
  # Run from the web root: the setting logFileDirectory="logs" is a path relative to it.
  (cd "$ROOT/webroot" && exec fastcgi-mono-server4 /applications=/:"$ROOT/webroot" \
    /socket=tcp:127.0.0.1:9090 /printlog /loglevels=Standard >"$RUN/mono.log" 2>&1) &
  echo $! >"$RUN/mono.pid"
  nginx -p "$ROOT/" -c scripts/nginx.conf -e "$RUN/nginx-error.log" >"$RUN/nginx.log" 2>&1 &
}

# Waits until the application answers (the first request compiles the site).
wait_up() {
  for i in $(seq 1 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' -m 60 "$URL/rsd.axd" || true)
    case "$code" in 000|502|503|504) sleep 1 ;; *) echo "serving $URL (rsd.axd: $code)"; return 0 ;; esac
  done
  echo "the site did not answer; see $RUN/mono.log and $RUN/nginx-error.log" >&2
  return 1
}

case "$1" in
  start) launch; wait_up ;;
  stop) stop ;;
  "") trap stop EXIT; launch; wait_up; wait ;;
  *) echo "usage: $0 [start|stop]" >&2; exit 2 ;;
esac
