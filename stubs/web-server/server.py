#!/usr/bin/env python3
"""STAND-IN for the servers the programs reach over HTTP, which are not to be had here:
- the setup server (www.setup-server.example, paths /setup/ and /Servizio/): serves the files of
  the folder given with --root, with Content-Length, and 404 for a missing file;
- the SOAP web service of GalmeTor.Core (.../wsservizi/wsaccessodati.asmx): answers
  GB_Execute_NoQuery, the only call the code makes, by running its query on its own SQLite store
  (--db, table SegnalazioniErrori) and returning the row count.
The programs reach it as their HTTP proxy (http_proxy=http://127.0.0.1:PORT), so a request line
carries the absolute URL of the host the code names.
  server.py --port PORT --root DIR --db FILE"""
import argparse, os, sqlite3, sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import unquote, urlsplit
from xml.sax.saxutils import escape
import xml.etree.ElementTree as ET

TEMPURI = "http://tempuri.org/"
SOAP = "http://schemas.xmlsoap.org/soap/envelope/"


class Handler(BaseHTTPRequestHandler):
    def log_message(self, fmt, *args):
        sys.stdout.write("%s %s\n" % (self.command, self.path))
        sys.stdout.flush()

    def reply(self, status, body, content_type="application/octet-stream"):
        self.send_response(status)
        self.send_header("Content-Type", content_type)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        path = os.path.normpath(unquote(urlsplit(self.path).path)).lstrip("/")
        file = os.path.join(self.server.root, path)
        if path.startswith("..") or not os.path.isfile(file):
            return self.reply(404, b"not found", "text/plain")
        with open(file, "rb") as f:
            self.reply(200, f.read())

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        action = self.headers.get("SOAPAction", "").strip('"')
        if action != TEMPURI + "GB_Execute_NoQuery":
            return self.fault("operation not served: " + action)
        call = ET.fromstring(body).find("{%s}Body/{%s}GB_Execute_NoQuery" % (SOAP, TEMPURI))
        query = call.findtext("{%s}query" % TEMPURI)
        try:
            with sqlite3.connect(self.server.db) as db:
                count = db.execute(query).rowcount
        except sqlite3.Error as e:
            return self.fault(str(e))
        self.reply(200, envelope('<GB_Execute_NoQueryResponse xmlns="%s"><GB_Execute_NoQueryResult>%d</GB_Execute_NoQueryResult></GB_Execute_NoQueryResponse>' % (TEMPURI, count)), "text/xml; charset=utf-8")

    def fault(self, text):
        self.reply(500, envelope("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(text)), "text/xml; charset=utf-8")


def envelope(content):
    return ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s"><soap:Body>%s</soap:Body></soap:Envelope>' % (SOAP, content)).encode("utf-8")


def main():
    parser = argparse.ArgumentParser()
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--root", required=True)
    parser.add_argument("--db", required=True)
    args = parser.parse_args()
    with sqlite3.connect(args.db) as db:
        db.execute("CREATE TABLE IF NOT EXISTS SegnalazioniErrori (CodCli TEXT, Errore TEXT, Note TEXT)")
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    server.root, server.db = os.path.abspath(args.root), args.db
    print("listening on 127.0.0.1:%d" % args.port, flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
