#!/usr/bin/env python3
"""SMTP sink for the mail jobs (027 iMESMail, 029 MailWork): stands in for a mail server.

Listens on 127.0.0.1 only (port MES_SMTP_PORT, default 2525), accepts every message without
authentication or TLS, and stores each one as a file <time>-<n>.eml (the message as received,
headers and MIME body) in MES_MAIL_DIR (default /tmp/mes-mail). Nothing is relayed.
"""
import itertools
import os
import socketserver
import time

HOST = "127.0.0.1"
PORT = int(os.environ.get("MES_SMTP_PORT", "2525"))
MAIL_DIR = os.environ.get("MES_MAIL_DIR", "/tmp/mes-mail")
counter = itertools.count(1)


class SmtpHandler(socketserver.StreamRequestHandler):
    def reply(self, line):
        self.wfile.write((line + "\r\n").encode("ascii"))
        self.wfile.flush()

    def handle(self):
        self.reply("220 localhost MES SMTP sink")
        sender, rcpts = None, []
        while True:
            raw = self.rfile.readline()
            if not raw:
                return
            line = raw.decode("utf-8", "replace").rstrip("\r\n")
            verb = line[:4].upper()
            if verb == "EHLO":
                self.reply("250-localhost")
                self.reply("250-8BITMIME")
                self.reply("250 SIZE 52428800")
            elif verb == "HELO":
                self.reply("250 localhost")
            elif verb == "MAIL":
                sender, rcpts = line[10:].strip(), []
                self.reply("250 OK")
            elif verb == "RCPT":
                rcpts.append(line[8:].strip())
                self.reply("250 OK")
            elif verb == "DATA":
                if sender is None or not rcpts:
                    self.reply("503 need MAIL and RCPT first")
                    continue
                self.reply("354 end with <CRLF>.<CRLF>")
                body = []
                while True:
                    data = self.rfile.readline()
                    if not data or data in (b".\r\n", b".\n"):
                        break
                    if data.startswith(b".."):
                        data = data[1:]
                    body.append(data)
                self.store(b"".join(body))
                sender, rcpts = None, []
                self.reply("250 OK stored")
            elif verb == "RSET":
                sender, rcpts = None, []
                self.reply("250 OK")
            elif verb == "NOOP":
                self.reply("250 OK")
            elif verb == "QUIT":
                self.reply("221 bye")
                return
            else:
                self.reply("502 command not implemented")

    @staticmethod
    def store(message):
        os.makedirs(MAIL_DIR, exist_ok=True)
        name = "%d-%d.eml" % (time.time_ns(), next(counter))
        tmp = os.path.join(MAIL_DIR, "." + name + ".part")
        with open(tmp, "wb") as f:
            f.write(message)
        os.replace(tmp, os.path.join(MAIL_DIR, name))  # readers never see a half-written file


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == "__main__":
    os.makedirs(MAIL_DIR, exist_ok=True)
    with Server((HOST, PORT), SmtpHandler) as server:
        server.serve_forever()
