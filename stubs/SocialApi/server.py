#!/usr/bin/env python3
"""Stand-in for the online Flickr, Facebook Graph and X (Twitter) APIs, which can't be had here.
It answers on 127.0.0.1 from the posts in a data file, read again at every request (so a post
added to the file arrives at the next search), filtered as each query asks: tags and taken dates
(Flickr), hashtag or mention, since id and date (X), feed, news feed or page and since and until time (Facebook).
Pictures are the files beside the data file. Sign-in is a plain stand-in: POST /signin with
service, email and password answers a token for a user of the data file, else 401.

    python3 server.py --port 8090 --data posts.json
"""
import argparse
import datetime
import hashlib
import json
import os
import re
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

DATA = None


def load():
    with open(DATA, encoding="utf-8") as f:
        return json.load(f)


def token(service, email, password):
    return hashlib.sha256(("%s:%s:%s" % (service, email.lower(), password)).encode()).hexdigest()[:32]


def known_token(service, value):
    return any(token(service, u["email"], u["password"]) == value for u in load()["users"])


def unix(text):
    return datetime.datetime.fromisoformat(text.replace("Z", "+00:00")).timestamp()


class Handler(BaseHTTPRequestHandler):
    def answer(self, status, body, kind="application/json"):
        data = body if isinstance(body, bytes) else json.dumps(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def picture(self, name):
        path = os.path.join(os.path.dirname(os.path.abspath(DATA)), os.path.basename(name))
        if not os.path.isfile(path):
            return self.answer(404, {"error": "no such picture"})
        with open(path, "rb") as f:
            self.answer(200, f.read(), "image/png")

    def base(self):
        return "http://%s/" % self.headers["Host"]

    def do_POST(self):
        form = parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("utf-8"))
        value = lambda k: form.get(k, [""])[0]
        if urlparse(self.path).path != "/signin":
            return self.answer(404, {"error": "not found"})
        for user in load()["users"]:
            if user["email"].lower() == value("email").lower() and user["password"] == value("password"):
                return self.answer(200, token(value("service"), value("email"), value("password")).encode(), "text/plain")
        self.answer(401, {"error": "wrong e-mail or password"})

    def do_GET(self):
        url = urlparse(self.path)
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        path = url.path
        if path.startswith("/images/") or path.startswith("/buddyicons/"):
            return self.picture(path.rsplit("/", 1)[1])
        if path == "/services/rest/":
            return self.flickr(query)
        if path.startswith("/1.1/"):
            return self.twitter(path[5:], query)
        if path.startswith("/v2.4/"):
            return self.facebook(path[6:], query)
        self.answer(404, {"error": "not found"})

    def flickr(self, query):
        method = query.get("method")
        if not known_token("flickr", query.get("auth_token", "")):
            return self.answer(200, {"stat": "fail", "code": 98, "message": "Invalid auth token"})
        if method == "flickr.auth.checkToken":
            return self.answer(200, {"stat": "ok", "auth": {"token": {"_content": query["auth_token"]}, "perms": {"_content": "read"}}})
        if method != "flickr.photos.search":
            return self.answer(200, {"stat": "fail", "code": 112, "message": "Method not found"})
        tags = {t.strip().lower() for t in query.get("tags", "").split(",") if t.strip()}
        since = query.get("min_taken_date", "")
        until = query.get("max_taken_date", "9999")
        folder = os.path.dirname(os.path.abspath(DATA))
        photos = [p for p in load()["flickr"] if tags & {t.lower() for t in p["tags"]} and since <= p["taken"] <= until]
        photos = photos[:int(query.get("per_page", 100))]
        self.answer(200, {"stat": "ok", "photos": {"photo": [{
            "id": p["id"], "owner": p["owner"], "title": p["title"], "datetaken": p["taken"],
            "iconserver": 1 if os.path.isfile(os.path.join(folder, p["owner"] + ".png")) else 0,
            "url_m": self.base() + "images/" + p["image"]} for p in photos]}})

    def twitter(self, path, query):
        if path == "users/show.json":
            return self.answer(200, {"id": 1, "screen_name": query.get("screen_name", ""), "name": query.get("screen_name", "")})
        if path != "search/tweets.json":
            return self.answer(404, {"errors": [{"code": 34, "message": "Sorry, that page does not exist"}]})
        terms = [t.strip().lower() for t in query.get("q", "").split(",") if t.strip()]
        since_id = int(query.get("since_id", 0) or 0)
        since = query.get("since", "")
        tweets = [t for t in load()["twitter"] if t["id"] > since_id and t["created"][:10] >= since
                  and any(re.search(re.escape(term) + r"\b", t["text"].lower()) for term in terms)]
        tweets = sorted(tweets, key=lambda t: -t["id"])[:int(query.get("count", 15))]
        self.answer(200, {"statuses": [{
            "id": t["id"], "id_str": str(t["id"]), "text": t["text"],
            "created_at": datetime.datetime.fromisoformat(t["created"].replace("Z", "+00:00")).strftime("%a %b %d %H:%M:%S +0000 %Y"),
            "user": dict(t["user"], profile_image_url=self.base() + "images/" + t["user"]["screen_name"] + ".png"),
            "entities": {"media": [{"type": "photo", "media_url": self.base() + "images/" + t["image"]}] if t.get("image") else []}}
            for t in tweets]})

    def facebook(self, path, query):
        if not known_token("facebook", query.get("access_token", "")):
            return self.answer(400, {"error": {"message": "Invalid OAuth access token.", "type": "OAuthException", "code": 190}})
        data = load()["facebook"]
        parts = path.split("/")
        if path == "me/accounts":
            return self.answer(200, {"data": [{"id": p["id"], "name": p["name"]} for p in data["pages"]]})
        if len(parts) == 2 and parts[1] == "feed":
            pages = {p["id"]: p["feed"] for p in data["pages"]}
            posts = data["feed"] if parts[0] == "me" else pages.get(parts[0])
        elif path == "me/home":
            posts = data["home"]
        else:
            posts = None
        if posts is None:
            return self.answer(404, {"error": {"message": "Unknown path components: /" + path, "type": "OAuthException", "code": 2500}})
        since = float(query.get("since", 0) or 0)
        until = float(query.get("until", 0) or "inf")
        posts = [p for p in posts if since <= unix(p["created_time"]) <= until][:int(query.get("limit", 25))]
        self.answer(200, {"data": [dict({k: v for k, v in p.items() if k != "image"}, **({"attachments": {"data": [{
            "type": "photo", "title": "", "url": self.base() + "images/" + p["image"], "target": {"id": p["id"] + "_photo"},
            "media": {"image": {"src": self.base() + "images/" + p["image"]}}}]}} if p.get("image") else {})) for p in posts]})

    def log_message(self, *args):
        pass


def main():
    global DATA
    parser = argparse.ArgumentParser(description="Flickr, Facebook and X API stand-in.")
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--data", required=True, help="the posts, as posts.json beside this program shows")
    DATA = parser.parse_args().data
    args = parser.parse_args()
    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
