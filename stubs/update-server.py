#!/usr/bin/env python3
"""Stand-in for the update and licence server that FileURL names, on 127.0.0.1.

Serves the files of a folder under /focus/ERP/ObvoRa/: GetObvoRaVersion.asp (the version on offer),
GetObvoRaDlls.asp (the DLL list, one relative path a line), ObvoRa-Signer.exe and the listed files.
As a licence server it always refuses the key.
usage: update-server.py <folder> <port>
"""
import functools
import http.server
import sys

PREFIX = "/focus/ERP/ObvoRa/"


class Handler(http.server.SimpleHTTPRequestHandler):
    def do_GET(self):
        if self.path.startswith(PREFIX + "CheckObvoRaKey.asp"):
            body = b"Blocked"
            self.send_response(200)
            self.send_header("Content-Length", str(len(body)))
            self.end_headers()
            self.wfile.write(body)
        elif self.path.startswith(PREFIX):
            self.path = "/" + self.path[len(PREFIX):]
            super().do_GET()
        else:
            self.send_error(404)


folder, port = sys.argv[1], int(sys.argv[2])
http.server.ThreadingHTTPServer(("127.0.0.1", port), functools.partial(Handler, directory=folder)).serve_forever()
