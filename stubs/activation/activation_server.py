#!/usr/bin/env python3
"""Stand-in for the licence activation server (https). A licence server stand-in: it reads the
posted activation request, logs it on stderr and always refuses it, with the error text in the
JSON field anError that the licence manager shows. Usage: activation_server.py CERTFILE KEYFILE [PORT]"""
import http.server, json, ssl, sys, urllib.parse


class Handler(http.server.BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get('Content-Length', 0))).decode('utf-8')
        form = urllib.parse.parse_qs(body)
        try:
            request = json.loads(form['0'][0])
            self.log_message('request %s', json.dumps(request, ensure_ascii=False))
            answer = dict(request, activationCode='',
                          anError='Der Freigabecode %s wurde nicht freigegeben.' % request.get('confirmationCode'))
        except (KeyError, ValueError):
            answer = {'anError': 'Die Anfrage ist fehlerhaft.'}
        data = json.dumps(answer).encode('utf-8')
        self.send_response(200)
        self.send_header('Content-Type', 'application/json')
        self.send_header('Content-Length', str(len(data)))
        self.end_headers()
        self.wfile.write(data)


if __name__ == '__main__':
    server = http.server.HTTPServer(('127.0.0.1', int(sys.argv[3]) if len(sys.argv) > 3 else 443), Handler)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(sys.argv[1], sys.argv[2])
    server.socket = context.wrap_socket(server.socket, server_side=True)
    server.serve_forever()
