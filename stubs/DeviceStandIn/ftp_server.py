#!/usr/bin/python3
# Device stand-in (not part of the product): the FTP server of one played device, so that the
# suite's VoipShell (FluentFTP) can move the device's files. Served by Debian's python3-pyftpdlib,
# rooted at the device folder (device path /data/x is <folder>/data/x), listening on the device's
# loopback address. The login is checked against the folder's standin.ini on every login
# (UserName, Password or PasswordCrypt), so a password the tool changes is in force at once.
# Uploads are recorded in the folder's commands.log.
# Usage: ftp_server.py DEVICE_FOLDER   (STANDIN_FTP_LOG=DEBUG logs every FTP command)
import logging
import os
import sys
import time
import warnings
import ipaddress

from pyftpdlib.authorizers import DummyAuthorizer, AuthenticationFailed
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer
from pyftpdlib.log import config_logging

with warnings.catch_warnings():
    warnings.simplefilter("ignore")
    import crypt


def read_settings(folder):
    values = {}
    with open(os.path.join(folder, "standin.ini"), encoding="utf-8") as f:
        for line in f:
            text = line.strip()
            if not text or text[0] in "#;" or "=" not in text:
                continue
            key, value = text.split("=", 1)
            values[key.strip().lower()] = value.strip()
    return values


def log(folder, message):
    with open(os.path.join(folder, "commands.log"), "a", encoding="utf-8") as f:
        f.write("%s %s\n" % (time.strftime("%Y-%m-%d %H:%M:%S"), message))


class DeviceAuthorizer(DummyAuthorizer):
    """One user, the device's, whose home is the device folder."""

    def __init__(self, folder):
        super().__init__()
        self.folder = folder

    def _user(self):
        return read_settings(self.folder).get("username", "root")

    def validate_authentication(self, username, password, handler):
        settings = read_settings(self.folder)
        plain = settings.get("password", "")
        hashed = settings.get("passwordcrypt", "")
        user = settings.get("username", "root")
        ok = (not user or username == user) and (
            (plain and password == plain) or
            (not plain and hashed.startswith("$1$") and crypt.crypt(password, hashed) == hashed))
        if not ok:
            log(self.folder, "ftp: login refused for '%s'" % username)
            raise AuthenticationFailed("Login incorrect.")

    def has_user(self, username):
        user = self._user()
        return not user or username == user

    def get_home_dir(self, username):
        return self.folder

    def get_perms(self, username):
        return "elradfmwMT"

    def has_perm(self, username, perm, path=None):
        if path is None:
            return True
        real = os.path.realpath(path)
        return real == self.folder or real.startswith(self.folder + os.sep)

    def get_msg_login(self, username):
        return "Login successful."

    def get_msg_quit(self, username):
        return "Goodbye."


class DeviceHandler(FTPHandler):
    def on_file_received(self, file):
        folder = self.authorizer.folder
        log(folder, "ftp: put /" + os.path.relpath(file, folder))


def main():
    folder = os.path.realpath(sys.argv[1])
    settings = read_settings(folder)
    address = settings.get("ipaddr", "")
    if not ipaddress.ip_address(address).is_loopback:
        sys.exit("IPAddr must be a loopback address (127.0.0.x), not '%s'" % address)
    config_logging(level=getattr(logging, os.environ.get("STANDIN_FTP_LOG", "INFO").upper(), logging.INFO))
    handler = DeviceHandler
    handler.authorizer = DeviceAuthorizer(folder)
    handler.banner = "device stand-in %s ready." % os.path.basename(folder)
    server = FTPServer((address, int(settings.get("ftpport", "21") or 21)), handler)
    server.serve_forever()


if __name__ == "__main__":
    main()
