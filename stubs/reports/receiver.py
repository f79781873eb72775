#!/usr/bin/env python3
"""Stand-in report receiver: takes the reports that TrackSkull posts (reached through http_proxy)
on 127.0.0.1 and appends each posted form (MailEmail, MailSubject, MailMessage, MailHTML) to a file.
Usage: receiver.py PORT FILE"""
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import parse_qs


class Receiver(BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get('Content-Length', 0))).decode('utf-8', 'replace')
        form = parse_qs(body, keep_blank_values=True)
        with open(sys.argv[2], 'a', encoding='utf-8') as out:
            out.write('=== POST %s\n' % self.path)
            for name in ('MailEmail', 'MailSubject', 'MailMessage', 'MailHTML'):
                out.write('%s: %s\n' % (name, form.get(name, [''])[0]))
        reply = b'Report received.'
        self.send_response(200)
        self.send_header('Content-Type', 'text/plain')
        self.send_header('Content-Length', str(len(reply)))
        self.end_headers()
        self.wfile.write(reply)


HTTPServer(('127.0.0.1', int(sys.argv[1])), Receiver).serve_forever()
