"""Stand-in for the SMTP server (smtp.office365.com:587): aiosmtpd on 127.0.0.1 with STARTTLS and
AUTH for the program's account; each message is kept as a file in the mail folder, headed by an
X-Rcpt-To line with every envelope recipient (Bcc included).

Usage: smtp_server.py CERT KEY FOLDER [PORT]"""
import os, ssl, sys, time, uuid
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult

ACCOUNT = b"datamart@company.example"


class Keep:
    def __init__(self, folder):
        self.folder = folder

    async def handle_DATA(self, server, session, envelope):
        name = os.path.join(self.folder, "%d-%s.eml" % (time.time_ns(), uuid.uuid4().hex[:8]))
        with open(name + ".part", "wb") as f:
            f.write(b"X-Rcpt-To: " + ", ".join(envelope.rcpt_tos).encode() + b"\r\n")
            f.write(envelope.original_content)
        os.rename(name + ".part", name)
        return "250 OK"


def authenticate(server, session, envelope, mechanism, auth_data):
    return AuthResult(success=getattr(auth_data, "login", None) == ACCOUNT)


def main():
    cert, key, folder = sys.argv[1:4]
    port = int(sys.argv[4]) if len(sys.argv) > 4 else 587
    os.makedirs(folder, exist_ok=True)
    tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
    tls.load_cert_chain(cert, key)
    # Mono's TLS client offers signature algorithms that OpenSSL's default level refuses.
    tls.set_ciphers("DEFAULT:@SECLEVEL=0")
    ctl = Controller(Keep(folder), hostname="127.0.0.1", port=port, tls_context=tls, require_starttls=True,
                     authenticator=authenticate, auth_require_tls=True, auth_exclude_mechanism=["CRAM-MD5"])
    ctl.start()
    print("SMTP stand-in on 127.0.0.1:%d, mail in %s" % (port, folder), flush=True)
    while True:
        time.sleep(3600)


if __name__ == "__main__":
    main()
