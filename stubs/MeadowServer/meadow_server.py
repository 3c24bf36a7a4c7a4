#!/usr/bin/env python3
"""Stand-in for the Meadow point-of-sale web API server (HTTP on 127.0.0.1).

Serves GET /api/v1/organization, /orders, /order-returns, /products and /purchase-orders from JSON
files in a data folder: <data>/<client key>/<name>.json, where <name> is organization, orders,
order-returns, products or purchase-orders (each list a JSON array). A request needs an
X-Consumer-Key header and an X-Client-Key that names a folder; otherwise it gets 401. Lists are
filtered by createdAt (UTC) with startDate <= createdAt < endDate when those are given, sorted by id
and handed out 50 at a time after the id in startingAfter, as {"data": [...], "hasMore": bool}.

Usage: meadow_server.py DATA_FOLDER [PORT [PARENT_PID]]
(port 0 picks a free one; the port is printed first; with PARENT_PID the server ends with that process)
"""
import json
import os
import sys
import threading
import time
from datetime import datetime, timezone
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlparse

PAGE = 50
LISTS = {"orders", "order-returns", "products", "purchase-orders"}


def utc(text):
    return datetime.fromisoformat(text.replace("Z", "+00:00")).astimezone(timezone.utc)


class Handler(BaseHTTPRequestHandler):
    def send(self, status, body):
        data = json.dumps(body).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        url = urlparse(self.path)
        name = url.path.rstrip("/").removeprefix("/api/v1/")
        key = self.headers.get("X-Client-Key", "")
        folder = os.path.join(self.server.data, key)
        if not self.headers.get("X-Consumer-Key") or not key or "/" in key or key.startswith(".") or not os.path.isdir(folder):
            return self.send(401, {"error": "Unauthorized"})
        if name != "organization" and name not in LISTS:
            return self.send(404, {"error": "Not Found"})
        path = os.path.join(folder, name + ".json")
        rows = json.load(open(path, encoding="utf-8")) if os.path.exists(path) else ([] if name in LISTS else None)
        if name == "organization":
            return self.send(200, rows) if rows else self.send(404, {"error": "Not Found"})
        query = {k: v[0] for k, v in parse_qs(url.query).items()}
        if "startDate" in query:
            rows = [r for r in rows if utc(r["createdAt"]) >= utc(query["startDate"])]
        if "endDate" in query:
            rows = [r for r in rows if utc(r["createdAt"]) < utc(query["endDate"])]
        after = int(query.get("startingAfter", 0))
        rows = sorted((r for r in rows if r["id"] > after), key=lambda r: r["id"])
        self.send(200, {"data": rows[:PAGE], "hasMore": len(rows) > PAGE})

    def log_message(self, *args):
        pass


def watch(pid):
    while True:
        try:
            os.kill(pid, 0)
        except OSError:
            os._exit(0)
        time.sleep(1)


def main():
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[2]) if len(sys.argv) > 2 else 0), Handler)
    server.data = sys.argv[1]
    print(server.server_address[1], flush=True)
    if len(sys.argv) > 3:
        threading.Thread(target=watch, args=(int(sys.argv[3]),), daemon=True).start()
    server.serve_forever()


if __name__ == "__main__":
    main()
