# Starts the stand-in (stubs/StandIn) for the shell that sources this file, after
# `dotnet build Program.slnx`: makes a certificate for the hosts that the stand-in serves, trusts it
# for Mono under a throwaway XDG_CONFIG_HOME, starts the stand-in on a free port over
# stubs/facebook-graph.json, with the editor's update service naming version 1.0 (the editor's own,
# so nothing newer), points http_proxy and https_proxy at it (no_proxy keeps local servers direct)
# and puts stubs/opener (the desktop's opener) first on PATH. Its EXIT trap stops the stand-in and
# removes the throwaway folder.
STANDIN_DIR=$(mktemp -d)
openssl req -x509 -newkey rsa:2048 -nodes -days 2 -subj "/CN=StandIn" -keyout "$STANDIN_DIR/key.pem" \
    -out "$STANDIN_DIR/cert.pem" 2>/dev/null \
    -addext "subjectAltName=DNS:api.facebook.com,DNS:www.editorvendor.example,DNS:editorvendor.example,DNS:www.google.com"
export XDG_CONFIG_HOME="$STANDIN_DIR/config"
cert-sync --quiet --user "$STANDIN_DIR/cert.pem"
dotnet stubs/StandIn/bin/Debug/net10.0/StandIn.dll stubs/facebook-graph.json \
    "$STANDIN_DIR/cert.pem" "$STANDIN_DIR/key.pem" "$STANDIN_DIR/port" 1.0 &
STANDIN_PID=$!
trap 'kill $STANDIN_PID; rm -rf "$STANDIN_DIR"' EXIT
for _ in $(seq 100); do [ -s "$STANDIN_DIR/port" ] && break; sleep 0.1; done
export http_proxy="http://127.0.0.1:$(cat "$STANDIN_DIR/port")" https_proxy="http://127.0.0.1:$(cat "$STANDIN_DIR/port")"
export no_proxy=localhost,127.0.0.1
export PATH="$PWD/stubs/opener:$PATH"
