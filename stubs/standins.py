#!/usr/bin/env python3
"""Starts the stand-ins for vMix (port 8088), H2R Graphics (port 4001) and VU Titler (port 5005),
the outside programs that GoStreamTimer and ZentaLix talk to over HTTP (vmix.py, h2r.py,
titler.py). Each loads its data file from this folder (vmix.xml, h2r.json, titler.json) and
keeps it in memory while it runs.

    python3 stubs/standins.py                      all three on 127.0.0.1
    python3 stubs/standins.py --host 127.0.0.1 --host 10.200.0.1   on both addresses, one state
    python3 stubs/standins.py --only vmix --vmix-port 18088
"""
import argparse
import os
import sys
import threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

sys.dont_write_bytecode = True  # no __pycache__ beside the stand-ins
from h2r import H2RStandIn
from titler import TitlerStandIn
from vmix import VmixStandIn

SERVICES = {"vmix": VmixStandIn, "h2r": H2RStandIn, "titler": TitlerStandIn}


def handler_for(service):
    class Handler(BaseHTTPRequestHandler):
        def serve(self):
            url = urlsplit(self.path)
            query = {k: v[0] for k, v in parse_qs(url.query, keep_blank_values=True).items()}
            length = int(self.headers.get("Content-Length") or 0)
            body = self.rfile.read(length) if length else b""
            status, content_type, text = service.handle(self.command, url.path, query, body)
            data = text.encode("utf-8")
            self.send_response(status)
            self.send_header("Content-Type", content_type + "; charset=utf-8")
            self.send_header("Content-Length", str(len(data)))
            self.end_headers()
            self.wfile.write(data)

        do_GET = do_POST = serve

        def log_message(self, format, *args):
            sys.stderr.write("%s %s\n" % (service.name, format % args))

    return Handler


def main():
    parser = argparse.ArgumentParser(description="Stand-ins for vMix, H2R Graphics and VU Titler.")
    parser.add_argument("--host", action="append", help="address to listen on; may be repeated (default 127.0.0.1)")
    parser.add_argument("--only", default="vmix,h2r,titler", help="services to start, comma separated (default vmix,h2r,titler)")
    for key, cls in SERVICES.items():
        parser.add_argument(f"--{key}-port", type=int, default=cls.default_port, help=f"{cls.name} port (default {cls.default_port})")
    args = parser.parse_args()

    keys = args.only.split(",")
    for key in keys:
        if key not in SERVICES:
            parser.error(f"unknown service {key!r}; choose from {', '.join(SERVICES)}")
    here = os.path.dirname(os.path.abspath(__file__))
    for key in keys:
        cls = SERVICES[key]
        service = cls(os.path.join(here, cls.data_file))
        port = getattr(args, f"{key}_port")
        for host in args.host or ["127.0.0.1"]:
            server = ThreadingHTTPServer((host, port), handler_for(service))
            threading.Thread(target=server.serve_forever, daemon=True).start()
            print(f"{cls.name} stand-in on http://{host}:{port} (data stubs/{cls.data_file})", flush=True)
    try:
        threading.Event().wait()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
