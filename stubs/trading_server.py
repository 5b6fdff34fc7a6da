#!/usr/bin/env python3
"""Stand-in for the trading (exchange) server, which can't be had here.

One HTTP server on 127.0.0.1:PORT that clients reach as their HTTP proxy (http_proxy, or
WebRequest.DefaultWebProxy), so the code's fixed addresses arrive unchanged: it answers by path
and ignores the host name. Its data (users, markets, tickers, the feed server, the announced
program version, its clock offset) is read from server_data.json beside it, or from DATAFILE;
FEED_PORT, when given, replaces the feed server's port.

usage: trading_server.py PORT [FEED_PORT] [DATAFILE]
"""
import datetime
import itertools
import json
import os
import sys
import threading
import uuid
import xmlrpc.client
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, unquote_plus, urlsplit

DATA = json.load(open(sys.argv[3] if len(sys.argv) > 3 else
                      os.path.join(os.path.dirname(os.path.abspath(__file__)), "server_data.json")))
if len(sys.argv) > 2:
    DATA["feed"]["port"] = int(sys.argv[2])
TICKERS = {str(t["id"]): t for t in DATA["tickers"]}
STEPS = {"M1": 1, "M5": 5, "M15": 15, "M30": 30, "H1": 60, "H4": 240, "D1": 1440}
sessions = {}  # PHPSESSID -> user id, or None before a good login
orders = {}
order_ids = itertools.count(5001)
lock = threading.Lock()


def now():
    return datetime.datetime.now() + datetime.timedelta(minutes=DATA.get("clock_offset_minutes", 0))


def decode_password(text):
    """Reverses APIAdapter.Encrypt_Decrypt after the URL decoding."""
    text = unquote_plus(text)
    n = len(text)
    return "".join(chr(ord(c) ^ ((255 + n + i + 1) % 255)) for i, c in enumerate(text))


def ticker_record(t):
    fields = ["0"] * 27
    fields[0], fields[1], fields[2], fields[3], fields[4] = "1", t["market"], t["alias"], t["name"], str(t["price"])
    fields[21], fields[22], fields[24] = t["symbol"], str(t["id"]), str(t["market_id"])
    return ",".join(fields)


def bars(ticker_id, days, resolution):
    if ticker_id not in TICKERS:
        return []
    step = datetime.timedelta(minutes=STEPS.get(resolution, 1))
    end = now()
    at = datetime.datetime.combine(end.date(), datetime.time()) - datetime.timedelta(days=max(days, 1) - 1)
    price, rows, i = TICKERS[ticker_id]["price"], [], 0
    while at <= end:
        p = round(price + 0.01 * (i % 20), 2)
        rows.append("%s,%s,%s,%s,%s,%d" % (at.strftime("%d.%m.%Y" if resolution == "D1" else "%Y-%m-%d %H:%M"), p, round(p - 0.05, 2), round(p + 0.05, 2), round(p + 0.01, 2), 100 + 10 * (i % 50)))
        at, i = at + step, i + 1
    return rows


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def answer(self, body, status=200, cookie=None):
        data = body.encode("latin-1")
        self.send_response(status)
        self.send_header("Content-Type", "text/plain")
        self.send_header("Content-Length", str(len(data)))
        self.send_header("Connection", "close")
        # Clients reach this server as their proxy, and Mono reads this header to know that the
        # connection is not kept; without it, now and then a request went out on a closed one.
        self.send_header("Proxy-Connection", "close")
        if cookie:
            self.send_header("Set-Cookie", "PHPSESSID=%s; path=/" % cookie)
        self.end_headers()
        self.wfile.write(data)

    def session(self):
        for part in self.headers.get("Cookie", "").split(";"):
            name, _, value = part.strip().partition("=")
            if name == "PHPSESSID":
                return value
        return None

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if urlsplit(self.path).path != "/RPC/XML/general.php":
            return self.answer("Not found", 404)
        params, method = xmlrpc.client.loads(body)
        sid = self.session() or uuid.uuid4().hex
        if method == "SKAExtreme.authenticate":
            user = next((u for u in DATA["users"] if u["name"] == params[0]), None)
            ok = user is not None and len(params) > 7 and decode_password(params[7]) == user["password"]
            with lock:
                sessions[sid] = user["id"] if ok else None
            result = user["id"] if ok else "0"
        elif method == "SKAExtreme.getGeneralSystemSettings" and params[:1] == ("STREAM_CLIENT_SERVER",):
            result = "%s|%s" % (DATA["feed"]["host"], DATA["feed"]["port"])
        else:
            body = xmlrpc.client.dumps(xmlrpc.client.Fault(1, "unknown method %s" % method), methodresponse=True)
            return self.answer(body)
        self.answer(xmlrpc.client.dumps((result,), methodresponse=True), cookie=sid)

    def do_GET(self):
        url = urlsplit(self.path)
        query = {k: v[0] for k, v in parse_qs(url.query, keep_blank_values=True).items()}
        path = url.path
        if path == "/backup/v5/ChartWrapper.ini":
            return self.answer(DATA["version"])
        if path == "/ObjectServer":
            return self.answer(self.quotes(query.get("tk", "")))
        user = sessions.get(self.session())
        if path == "/clients/logout.php":
            with lock:
                sessions.pop(self.session(), None)
            return self.answer("OK")
        if not path.startswith("/api/"):
            return self.answer("Not found", 404)
        if user is None:
            return self.answer("Unauthorized Access by user", 403)
        if path == "/api/MarketInformationAPI.php":
            return self.answer("\r".join("%d,%s,%s,1,Active" % (m["id"], m["code"], m["title"]) for m in DATA["markets"]))
        if path == "/api/MarketTickerInformationAPI.php":
            records = ["DATE,%s,0" % now().strftime("%Y-%m-%d")] + [ticker_record(t) for t in DATA["tickers"]]
            return self.answer("".join(r + "</\r" for r in records))
        if path == "/api/ChartDataAPI2.php":
            rows = ["TIMESTAMP,%s" % now().strftime("%Y-%m-%d %H:%M:%S"), "ticker_id,%s" % query.get("ticker_id"), "date,price,low,high,close,volume"]
            rows += bars(query.get("ticker_id"), int(query.get("days", "1") or 1), query.get("resolution", "M1")) + ["END"]
            return self.answer("\r".join(rows))
        if path == "/api/TickerInformationAPI.php":
            t = TICKERS.get(query.get("apiTickerId") or query.get("ticker_id"))
            if t is None:
                return self.answer("Unknown ticker", 404)
            p = t["price"]
            return self.answer("%s,%s,%s,%s,1000,1000,%s,%s,%s,%s,%s" % (t["symbol"], t["name"], p - 0.05, p + 0.05, p, p + 0.5, p - 0.5, p * 1.1, p * 0.9))
        if path == "/api/PlaceOrderAPI.php":
            t = TICKERS.get(query.get("apiTickerId"))
            if t is None:
                return self.answer("Unknown ticker", 404)
            quantity = int(query.get("apiQuantity", "0"))
            filled = 0 < quantity <= DATA.get("max_order_quantity", quantity)
            with lock:
                order_id = next(order_ids)
                orders[order_id] = (user, t, query.get("apiOrderType"), quantity, filled)
            return self.answer('{"order_id":"%d","status":"%s"}' % (order_id, "filled" if filled else "rejected"))
        if path == "/api/OrdersListAPI.php":
            order = orders.get(int(query.get("orderId", "0") or 0))
            if order is None or order[0] != user:
                return self.answer("COUNT|*|0")
            _, t, kind, quantity, filled = order
            lot = DATA.get("fill_lot", quantity) if filled else max(quantity, 1)  # one row per execution
            rows = []
            for done in range(0, max(quantity, 1), lot):
                fields = ["Order", user, str(t["id"]), query["orderId"], kind, t["symbol"], t["market"], str(min(lot, quantity - done)), str(t["price"])] + ["0"] * 8
                fields[13 if filled else 15] = "1"
                rows.append("|*|".join(fields))
            return self.answer("COUNT|*|%d\r" % len(rows) + "\r".join(rows))
        self.answer("Not found", 404)

    def quotes(self, tickers):
        stamp = int(now().timestamp())
        lines = ["%d" % stamp, "id,price,ask,last,tick,lastvol,time,close,totalvol,trades,volume,trades,volume,lastsize,lasttick,raw,askvol,ticktype"]
        for tid in filter(None, tickers.split(",")):
            t = TICKERS.get(tid.strip())
            if t:
                p = t["price"]
                row = (t["id"], p, p + 0.05, p, p, 100, stamp, p, 5000, 12, 5000, 12, 5000, 100, p, "raw", 100, "T")
                lines.append(",".join(str(v) for v in row[:DATA.get("quote_fields", len(row))]))
        return "\r".join(lines)

    def log_message(self, fmt, *args):
        sys.stderr.write("trading server: " + fmt % args + "\n")


if __name__ == "__main__":
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler)
    print("trading server on 127.0.0.1:%s" % sys.argv[1], flush=True)
    server.serve_forever()
