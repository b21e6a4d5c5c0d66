"""Stand-in for the FTP servers the program names: pyftpdlib on 127.0.0.1, one account a server,
each with its own folder under ROOT (ROOT/<user>), where files are really stored and served.

Usage: ftp_server.py ROOT PORT USER:PASSWORD [USER:PASSWORD ...]"""
import os, sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer


def main():
    root, port = sys.argv[1], int(sys.argv[2])
    auth = DummyAuthorizer()
    for account in sys.argv[3:]:
        user, password = account.split(":", 1)
        home = os.path.join(root, user)
        os.makedirs(home, exist_ok=True)
        auth.add_user(user, password, home, perm="elradfmw")
    handler = FTPHandler
    handler.authorizer = auth
    server = FTPServer(("127.0.0.1", port), handler)
    print("FTP stand-in on 127.0.0.1:%d, files in %s" % (port, root), flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
