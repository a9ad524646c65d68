#!/usr/bin/env python3
# Stand-in for two web servers of the code: the external-address service (ExternalIPAddressServer: "/"
# answers the caller's own address) and the load-drawing file server (PDFPrefix:
# "/GetFile.ashx?file=NAME" answers the file NAME from the folder given, default files/ beside this script,
# which holds placeholder drawings for the loads of the Core stand-in's data).
# Usage: http_answer.py [--host 127.0.0.1] [--port 80] [--files DIR]
import argparse
import os
import urllib.parse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

FILES = os.path.join(os.path.dirname(os.path.abspath(__file__)), 'files')
TYPES = {'.pdf': 'application/pdf', '.png': 'image/png', '.html': 'text/html'}


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urllib.parse.urlparse(self.path)
        if url.path.lower() == '/getfile.ashx':
            name = os.path.basename(urllib.parse.parse_qs(url.query).get('file', [''])[0])
            path = os.path.join(FILES, name)
            if not name or not os.path.isfile(path):
                return self.answer(404, b'not found', 'text/plain')
            with open(path, 'rb') as f:
                return self.answer(200, f.read(), TYPES.get(os.path.splitext(name)[1].lower(), 'application/octet-stream'))
        self.answer(200, self.client_address[0].encode(), 'text/plain')

    def answer(self, status, body, content_type):
        self.send_response(status)
        self.send_header('Content-Type', content_type)
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, format, *args):
        pass


if __name__ == '__main__':
    parser = argparse.ArgumentParser()
    parser.add_argument('--host', default='127.0.0.1')
    parser.add_argument('--port', type=int, default=80)
    parser.add_argument('--files', default=FILES)
    args = parser.parse_args()
    FILES = args.files
    ThreadingHTTPServer((args.host, args.port), Handler).serve_forever()
