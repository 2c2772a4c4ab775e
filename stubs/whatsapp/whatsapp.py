#!/usr/bin/python3
"""Stand-in for the WhatsApp Business Cloud API (graph.facebook.com/<version>/<phone id>/media and
/<phone id>/messages) as called by 001_RALVOTIA/src/Api_Whatsapp.vb (CargarMedios, EnviarApiWhatsapp).

    python3 stubs/whatsapp/whatsapp.py --token TOKEN --phone PHONE_ID --template NAME [--dir DIR] [--port 8082]

Uploads (multipart, field "file") are kept as DIR/media/<id>-<file name> and answered with {"id": ...};
each template message sent is appended as one JSON line to DIR/messages.log. A wrong bearer token,
phone id, template name or media id gets the API's JSON error body."""
import argparse, email.parser, email.policy, json, os, secrets
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

media = {}  # media id -> stored file path


class Api(BaseHTTPRequestHandler):
    def reply(self, status, obj):
        data = json.dumps(obj).encode()
        self.send_response(status)
        self.send_header('Content-Type', 'application/json')
        self.send_header('Content-Length', str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, *args):  # the requests that count are in messages.log
        pass

    def error(self, status, message, code, kind='OAuthException'):
        self.reply(status, {'error': {'message': message, 'type': kind, 'code': code}})

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get('Content-Length') or 0))
        parts = self.path.strip('/').split('/')
        if len(parts) < 2 or parts[-1] not in ('media', 'messages'):
            return self.error(404, 'Unknown path components: ' + self.path, 2500)
        if self.headers.get('Authorization') != 'Bearer ' + A.token:
            return self.error(401, 'Invalid OAuth access token - Cannot parse access token', 190)
        if parts[-2] != A.phone:
            return self.error(400, "Unsupported post request. Object with ID '%s' does not exist" % parts[-2], 100, 'GraphMethodException')
        (self.upload if parts[-1] == 'media' else self.message)(body)

    def upload(self, body):
        msg = email.parser.BytesParser(policy=email.policy.HTTP).parsebytes(
            b'Content-Type: ' + self.headers.get('Content-Type', '').encode() + b'\r\n\r\n' + body)
        fields = {p.get_param('name', header='content-disposition'): p for p in msg.iter_parts()} if msg.is_multipart() else {}
        if 'file' not in fields or fields.get('messaging_product') is None or fields['messaging_product'].get_content().strip() != 'whatsapp':
            return self.error(400, '(#100) The parameter file and messaging_product=whatsapp are required.', 100)
        mid = str(secrets.randbelow(10 ** 15))
        path = os.path.join(A.dir, 'media', mid + '-' + os.path.basename(fields['file'].get_filename() or 'file'))
        with open(path, 'wb') as f:
            f.write(fields['file'].get_payload(decode=True))
        media[mid] = path
        self.reply(200, {'id': mid})

    def message(self, body):
        try:
            req = json.loads(body)
            tpl = req['template']
            comps = {c['type']: c.get('parameters', []) for c in tpl.get('components', [])}
            doc = next(p['document'] for p in comps.get('header', []) if p['type'] == 'document')
        except (ValueError, KeyError, TypeError, StopIteration):
            return self.error(400, '(#100) Invalid parameter: a template message with a document header is required', 100)
        if req.get('messaging_product') != 'whatsapp' or not req.get('to'):
            return self.error(400, '(#100) The parameter to is required.', 100)
        if tpl.get('name') != A.template:
            return self.error(404, '(#132001) Template name does not exist in the translation', 132001)
        if doc.get('id') not in media:
            return self.error(400, '(#131053) Media upload error: unknown media id %s' % doc.get('id'), 131053)
        wamid = 'wamid.' + secrets.token_hex(12)
        with open(os.path.join(A.dir, 'messages.log'), 'a') as f:
            f.write(json.dumps({'id': wamid, 'to': req['to'], 'template': tpl['name'],
                                'parameters': [p.get('text') for p in comps.get('body', [])],
                                'media_id': doc['id'], 'file': media[doc['id']], 'filename': doc.get('filename')}) + '\n')
        self.reply(200, {'messaging_product': 'whatsapp', 'contacts': [{'input': req['to'], 'wa_id': req['to']}], 'messages': [{'id': wamid}]})


if __name__ == '__main__':
    ap = argparse.ArgumentParser()
    for opt in ('--token', '--phone', '--template'):
        ap.add_argument(opt, required=True)
    ap.add_argument('--dir', default='.')
    ap.add_argument('--port', type=int, default=8082)
    A = ap.parse_args()
    os.makedirs(os.path.join(A.dir, 'media'), exist_ok=True)
    ThreadingHTTPServer(('127.0.0.1', A.port), Api).serve_forever()
