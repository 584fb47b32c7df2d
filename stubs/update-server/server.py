#!/usr/bin/env python3
"""Stand-in for the vendor's update server (www.softvendor.example, www.updates.example) that the
update dialogs of 002_ECUSToolManualUpdate reach. The program gets here through the proxy setting
(http_proxy=http://127.0.0.1:PORT), so request lines carry absolute URLs; only the path counts.

  POST /ECUS/SoapListener/ECUSUpdateOnline.asp  GetLastUpdate for ECUSTOOL -> <Root Ok="yes">date</Root>
                                                 (date from data/lastupdate.txt), else <Root Ok="no"/>
  GET  /ecus/ECUSTOOLUpdate.EXE, /TeamViewerQS.exe  the files of the same names in data/
  anything else: 404

Usage: python3 server.py [PORT]   (default 8808, listens on 127.0.0.1)
"""
import os
import sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit

DATA = os.path.join(os.path.dirname(os.path.abspath(__file__)), "data")
LISTENER = "/ecus/soaplistener/ecusupdateonline.asp"
DOWNLOADS = {"/ecus/ecustoolupdate.exe": "ECUSTOOLUpdate.exe", "/teamviewerqs.exe": "TeamViewerQS.exe"}


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def answer(self, code, body, ctype):
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        name = DOWNLOADS.get(urlsplit(self.path).path.lower())
        if name and os.path.isfile(os.path.join(DATA, name)):
            with open(os.path.join(DATA, name), "rb") as f:
                self.answer(200, f.read(), "application/octet-stream")
        else:
            self.answer(404, b"Not found", "text/plain")

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if urlsplit(self.path).path.lower() != LISTENER:
            self.answer(404, b"Not found", "text/plain")
            return
        try:
            root = ET.fromstring(body)
            ok = root.findtext("Function") == "GetLastUpdate" and root.findtext("SanPham") == "ECUSTOOL"
        except ET.ParseError:
            ok = False
        if ok:
            with open(os.path.join(DATA, "lastupdate.txt"), encoding="utf-8") as f:
                reply = '<Root Ok="yes">%s</Root>' % f.read().strip()
        else:
            reply = '<Root Ok="no"/>'
        self.answer(200, reply.encode("utf-8"), "text/xml; charset=utf-8")


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8808
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
