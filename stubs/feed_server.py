#!/usr/bin/env python3
"""Stand-in for the market data feed server, which can't be had here.

Speaks MDFAdapter's line protocol on a loopback port:
  client: LOGIN,user,password,usertype,language | ADD,symbol | REMOVE,symbol | PRICE,symbol,option
  server: LOGIN,OK | LOGIN,FAIL | QUOTE,market,symbol,price,trades,totalvolume
Users and tickers come from server_data.json (or the file named second on the command line).
Every second each watched symbol gets a quote whose price moves and whose total volume grows.

usage: feed_server.py PORT [DATAFILE]
"""
import json
import os
import random
import socketserver
import sys
import threading
import time

DATA = json.load(open(sys.argv[2] if len(sys.argv) > 2 else
                      os.path.join(os.path.dirname(os.path.abspath(__file__)), "server_data.json")))
USERS = {u["name"]: u["password"] for u in DATA["users"]}
TICKERS = {t["symbol"]: t for t in DATA["tickers"]}
state = {s: {"price": t["price"], "trades": 0, "volume": 0} for s, t in TICKERS.items()}
lock = threading.Lock()


def quote(symbol, move):
    with lock:
        s = state[symbol]
        if move:
            s["price"] = round(max(0.01, s["price"] + random.choice((-0.05, 0.05))), 2)
            s["trades"] += 1
            s["volume"] += random.randint(100, 1000)
        return "QUOTE,%s,%s,%s,%d,%d\n" % (TICKERS[symbol]["market"], symbol, s["price"], s["trades"], s["volume"])


class Handler(socketserver.StreamRequestHandler):
    def handle(self):
        watch, logged_in = set(), False
        send_lock = threading.Lock()
        stop = threading.Event()

        def send(line):
            with send_lock:
                self.wfile.write(line.encode("ascii"))

        def pump():
            while not stop.wait(1):
                for symbol in list(watch):
                    try:
                        send(quote(symbol, True))
                    except OSError:
                        return

        threading.Thread(target=pump, daemon=True).start()
        try:
            for raw in self.rfile:
                fields = raw.decode("ascii", "replace").strip().split(",")
                cmd = fields[0]
                if cmd == "LOGIN":
                    logged_in = len(fields) >= 3 and USERS.get(fields[1]) == fields[2]
                    send("LOGIN,OK\n" if logged_in else "LOGIN,FAIL\n")
                elif not logged_in or len(fields) < 2 or fields[1] not in TICKERS:
                    continue
                elif cmd == "ADD":
                    watch.add(fields[1])
                elif cmd == "REMOVE":
                    watch.discard(fields[1])
                elif cmd == "PRICE":
                    send(quote(fields[1], False))
        except OSError:
            pass
        finally:
            stop.set()


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True


if __name__ == "__main__":
    with Server(("127.0.0.1", int(sys.argv[1])), Handler) as server:
        print("feed server on 127.0.0.1:%s" % sys.argv[1], flush=True)
        server.serve_forever()
