#!/usr/bin/python3
"""Stand-in for the company's SMTP account (SACONF IMailHost/IMailPort/IMailUser/IMailPwd) that
001_RALVOTIA/src/Email_Installer.vb Enviar_Correo sends through with EnableSsl (STARTTLS).

    python3 stubs/smtp/smtp.py --dir DIR [--port 8026] [--user USER --password PASSWORD]

Debian's aiosmtpd on 127.0.0.1 with STARTTLS required. Its self-signed certificate for 127.0.0.1
is made with openssl on the first start and kept in ~/.config/ralvotia-smtp/; each start adds it,
when missing, to Mono's trust store of the user (cert-sync --user), so Mono's own validation of the
server certificate passes. With --user, AUTH (PLAIN/LOGIN, after STARTTLS) must give that account.
Each mail received is saved as DIR/mail-N.eml, and "file<TAB>from<TAB>recipients" is appended to
DIR/mails.log."""
import argparse, logging, os, ssl, subprocess, threading, warnings
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult

p = argparse.ArgumentParser()
p.add_argument('--dir', required=True)
p.add_argument('--port', type=int, default=8026)
p.add_argument('--user')
p.add_argument('--password')
A = p.parse_args()
warnings.simplefilter('ignore', DeprecationWarning)  # TLS 1.0, below
logging.getLogger('mail.log').setLevel(logging.ERROR)
os.makedirs(A.dir, exist_ok=True)

keys = os.path.expanduser('~/.config/ralvotia-smtp')
cert, key = os.path.join(keys, 'cert.pem'), os.path.join(keys, 'key.pem')
if not os.path.exists(cert):
    os.makedirs(keys, exist_ok=True)
    subprocess.run(['openssl', 'req', '-x509', '-newkey', 'rsa:2048', '-nodes', '-days', '3650', '-keyout', key,
                    '-out', cert, '-subj', '/CN=127.0.0.1', '-addext', 'subjectAltName=IP:127.0.0.1'],
                   check=True, capture_output=True)
# Adds it to Mono's trust store of the user (only when missing there).
subprocess.run(['cert-sync', '--quiet', '--user', cert], check=True, capture_output=True)
tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
tls.load_cert_chain(cert, key)
# Mono's SmtpClient offers only TLS 1.0 (SslProtocols.Default) for STARTTLS, with SHA-1 signatures.
tls.minimum_version = ssl.TLSVersion.TLSv1
tls.set_ciphers('DEFAULT:@SECLEVEL=0')


def cuenta(server, session, envelope, mechanism, data):
    ok = data.login.decode() == A.user and data.password.decode() == A.password
    return AuthResult(success=ok)


class Buzon:
    lock = threading.Lock()

    async def handle_DATA(self, server, session, envelope):
        with self.lock:
            n = len([f for f in os.listdir(A.dir) if f.startswith('mail-')]) + 1
            name = 'mail-%d.eml' % n
            with open(os.path.join(A.dir, name), 'wb') as f:
                f.write(envelope.original_content)
            with open(os.path.join(A.dir, 'mails.log'), 'a') as f:
                f.write('%s\t%s\t%s\n' % (name, envelope.mail_from, ','.join(envelope.rcpt_tos)))
        return '250 OK'


opts = dict(tls_context=tls, require_starttls=True)
if A.user:
    opts.update(authenticator=cuenta, auth_required=True)
srv = Controller(Buzon(), hostname='127.0.0.1', port=A.port, **opts)
srv.start()
threading.Event().wait()
