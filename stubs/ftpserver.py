#!/usr/bin/python3
"""Launcher of the offices' FTP server for runs and tests on this machine: Debian's pyftpdlib
serves one folder to a named user (the program's UsuarioFTP and PasswordFTP) and to anonymous,
both with write rights. Like the Windows FTP servers that the code was written for, a name with
no exact match is matched to one that differs only in case.

    ftpserver.py [--port 2121] [--root FOLDER] [--user sucursal] [--password sucursal]
"""
import argparse, os
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.filesystems import AbstractedFS
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import ThreadedFTPServer


class CaseInsensitiveFS(AbstractedFS):
    def ftp2fs(self, ftppath):
        path = super().ftp2fs(ftppath)
        folder, name = os.path.split(path)
        if not os.path.exists(path) and os.path.isdir(folder):
            for entry in os.listdir(folder):
                if entry.lower() == name.lower():
                    return os.path.join(folder, entry)
        return path


def main():
    here = os.path.dirname(os.path.abspath(__file__))
    parser = argparse.ArgumentParser()
    parser.add_argument('--host', default='127.0.0.1')
    parser.add_argument('--port', type=int, default=2121)
    parser.add_argument('--root', default=os.path.join(here, 'data', 'ftp'))
    parser.add_argument('--user', default='sucursal')
    parser.add_argument('--password', default='sucursal')
    args = parser.parse_args()
    os.makedirs(args.root, exist_ok=True)
    authorizer = DummyAuthorizer()
    authorizer.add_user(args.user, args.password, args.root, perm='elradfmwMT')
    authorizer.add_anonymous(args.root, perm='elradfmwMT')
    handler = FTPHandler
    handler.authorizer = authorizer
    handler.abstracted_fs = CaseInsensitiveFS
    ThreadedFTPServer((args.host, args.port), handler).serve_forever()


if __name__ == '__main__':
    main()
