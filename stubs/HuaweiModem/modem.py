#!/usr/bin/env python3
"""Stands in for a Huawei LTE modem, a device that is not here: its web API, on 127.0.0.1.

It holds the SMS given at start and answers the calls the hub's HuaweiSms source makes:
  GET  /api/webserver/SesTokInfo   a session cookie and a one-time verification token
  POST /api/user/login             sign-in (password_type 4: base64 of the SHA-256 hex of user,
                                   base64 of the SHA-256 hex of the password, and the token)
  POST /api/sms/sms-list           the received SMS, ReadCount at a time
  POST /api/sms/delete-sms         deletes the SMS of the given Index
  POST /api/user/logout
Every POST needs the session's cookie and a token it was given; the SMS calls need a signed-in
session. Errors answer <error><code>...</code></error>: 125002 bad token or session, 108006 wrong
user or password, 100003 not signed in.

    python3 modem.py [--port 8081] [--user admin] [--password secret] [--sms NUMBER TEXT]...
"""
import argparse
import base64
import hashlib
import secrets
import threading
import time
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


def hidden(text):
    return base64.b64encode(hashlib.sha256(text.encode("utf-8")).hexdigest().encode("ascii")).decode("ascii")


class Modem:
    def __init__(self, user, password, sms):
        self.user, self.password = user, password
        self.sessions = {}  # session id -> {"token": last token given, "signed": bool}
        self.lock = threading.Lock()
        now = time.strftime("%Y-%m-%d %H:%M:%S")
        self.sms = [{"Index": str(40001 + i), "Phone": phone, "Content": text, "Date": now} for i, (phone, text) in enumerate(sms)]


class Handler(BaseHTTPRequestHandler):
    def session(self):
        for part in (self.headers.get("Cookie") or "").split(";"):
            name, _, value = part.strip().partition("=")
            if name == "SessionID" and value in self.server.modem.sessions:
                return value
        return None

    def do_GET(self):
        modem = self.server.modem
        if self.path != "/api/webserver/SesTokInfo":
            return self.answer("<error><code>100002</code><message></message></error>")
        with modem.lock:
            sid = self.session()
            if sid is None:
                sid = secrets.token_hex(16)
                modem.sessions[sid] = {"token": None, "signed": False}
            token = secrets.token_hex(16)
            modem.sessions[sid]["token"] = token
        self.answer("<response><SesInfo>SessionID=%s</SesInfo><TokInfo>%s</TokInfo></response>" % (sid, token))

    def do_POST(self):
        modem = self.server.modem
        body = ET.fromstring(self.rfile.read(int(self.headers.get("Content-Length", 0))))
        with modem.lock:
            sid = self.session()
            state = modem.sessions.get(sid)
            token = self.headers.get("__RequestVerificationToken")
            if state is None or token is None or token != state["token"]:
                return self.answer("<error><code>125002</code><message></message></error>")
            state["token"] = None
            if self.path == "/api/user/login":
                if body.findtext("Username") != modem.user or body.findtext("Password") != hidden(modem.user + hidden(modem.password) + token):
                    return self.answer("<error><code>108006</code><message></message></error>")
                del modem.sessions[sid]
                sid = secrets.token_hex(16)
                modem.sessions[sid] = {"token": None, "signed": True}
                return self.answer("<response>OK</response>", "SessionID=%s; path=/; HttpOnly" % sid)
            if not state["signed"]:
                return self.answer("<error><code>100003</code><message></message></error>")
            if self.path == "/api/user/logout":
                state["signed"] = False
                return self.answer("<response>OK</response>")
            if self.path == "/api/sms/sms-list":
                count, page = int(body.findtext("ReadCount") or 20), int(body.findtext("PageIndex") or 1)
                inbox = modem.sms if body.findtext("Ascending") == "1" else list(reversed(modem.sms))
                items = inbox[(page - 1) * count:page * count]
                messages = "".join("<Message><Smstat>0</Smstat><Index>%s</Index><Phone>%s</Phone><Content>%s</Content><Date>%s</Date>"
                                   "<Sca></Sca><SaveType>4</SaveType><Priority>0</Priority><SmsType>1</SmsType></Message>"
                                   % (m["Index"], escape(m["Phone"]), escape(m["Content"]), m["Date"]) for m in items)
                return self.answer("<response><Count>%d</Count><Messages>%s</Messages></response>" % (len(items), messages))
            if self.path == "/api/sms/delete-sms":
                index = body.findtext("Index")
                modem.sms = [m for m in modem.sms if m["Index"] != index]
                return self.answer("<response>OK</response>")
        self.answer("<error><code>100002</code><message></message></error>")

    def answer(self, xml, cookie=None):
        data = ('<?xml version="1.0" encoding="UTF-8"?>' + xml).encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/html; charset=UTF-8")
        self.send_header("Content-Length", str(len(data)))
        if cookie:
            self.send_header("Set-Cookie", cookie)
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, format, *args):
        pass


def escape(text):
    return text.replace("&", "&amp;").replace("<", "&lt;").replace(">", "&gt;")


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, default=8081)
    parser.add_argument("--user", default="admin")
    parser.add_argument("--password", default="secret")
    parser.add_argument("--sms", nargs=2, action="append", default=[], metavar=("NUMBER", "TEXT"))
    args = parser.parse_args()
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    server.modem = Modem(args.user, args.password, args.sms)
    server.serve_forever()


if __name__ == "__main__":
    main()
