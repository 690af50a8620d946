#!/usr/bin/env python3
"""Stand-in for the update site that Help > Check for Updates reads (frmSmme.CheckForUpdates).
It serves the two-line version file (version, then download address) on this machine, for any path.

    python3 stubs/version-server.py [PORT] [VERSION] [DOWNLOAD_ADDRESS]

Defaults: port 8765, version 1.0.0.0 (the program's own: "You have the latest version"). A higher
version, e.g. 99.0.0.0, gives the offer of a newer one. Point the program at it with Tools > Options >
Update Check Address = http://127.0.0.1:PORT/version.txt
"""
import http.server, sys

port = int(sys.argv[1]) if len(sys.argv) > 1 else 8765
version = sys.argv[2] if len(sys.argv) > 2 else "1.0.0.0"
download = sys.argv[3] if len(sys.argv) > 3 else f"http://127.0.0.1:{port}/download"
body = f"{version}\n{download}\n".encode()


class Handler(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        self.send_response(200)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


http.server.HTTPServer(("127.0.0.1", port), Handler).serve_forever()
