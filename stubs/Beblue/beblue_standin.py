#!/usr/bin/env python3
"""Stand-in for the Beblue cashback/loyalty HTTP API (pdv-api), on loopback.

It answers the calls the program makes through BriviLio.Valor.Comum.EnviarJson (001 HomeController.5/6,
002 ArquivoBeBlue), with the base URL taken from ProgramaFidelidadeAdministradora.DsUrl in the database
(point it at http://127.0.0.1:<port>):
  POST   /sales                               open a sale: PENDING, or FINALIZED when "completed" is true
  GET    /sales/payments/sendSmsCode/<cpf>    "send" a token to the customer (written to this log)
  POST   /sales/<saleId>/payments[/smsCode]   pay with cashback, checked against that token
  PUT    /sales/<saleId>                      finish the sale with its document (info)
  DELETE /sales/<saleId>[/payments/<id>]      cancel a sale or one of its payments
Replies are JSON with the keys the program reads (saleId, paymentId, status, nsu, date); errors come
with a non-2xx status and {"message": ...}. State lives in memory for the life of the process.
Usage: beblue_standin.py [port]   (default: $BEBLUE_PORT or 8091)
"""
import json
import os
import random
import re
import sys
import threading
import uuid
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

lock = threading.Lock()
sales = {}            # saleId -> sale
references = set()    # saleReference values already used (each may open one sale only)
codes = {}            # CPF (digits only) -> token "sent" by SMS
nsu = [0]


def digits(text):
    return re.sub(r"\D", "", text or "")


def now():
    return datetime.now().strftime("%Y-%m-%dT%H:%M:%S")


def next_nsu():
    nsu[0] += 1
    return "%06d" % nsu[0]


class Handler(BaseHTTPRequestHandler):

    def reply(self, status, body):
        data = json.dumps(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def body(self):
        length = int(self.headers.get("Content-Length") or 0)
        if length == 0:
            return {}
        return json.loads(self.rfile.read(length).decode("utf-8"))

    def handle_call(self, method):
        path = self.path.split("?")[0].rstrip("/")
        if not self.headers.get("api-key"):
            return self.reply(401, {"message": "api-key header missing"})
        try:
            data = self.body() if method in ("POST", "PUT") else {}
        except ValueError:
            return self.reply(400, {"message": "body is not JSON"})
        with lock:
            m = re.fullmatch(r"/sales/payments/sendSmsCode/([^/]+)", path)
            if method == "GET" and m:
                return self.send_code(digits(m.group(1)))
            if method == "POST" and path == "/sales":
                return self.open_sale(data)
            m = re.fullmatch(r"/sales/([^/]+)/payments(/smsCode)?", path)
            if method == "POST" and m:
                return self.pay(m.group(1), data)
            m = re.fullmatch(r"/sales/([^/]+)", path)
            if method == "PUT" and m:
                return self.finish_sale(m.group(1), data)
            if method == "DELETE" and m:
                return self.cancel(m.group(1), None)
            m = re.fullmatch(r"/sales/([^/]+)/payments/([^/]+)", path)
            if method == "DELETE" and m:
                return self.cancel(m.group(1), m.group(2))
        return self.reply(404, {"message": "no such route: %s %s" % (method, path)})

    def open_sale(self, data):
        if not data.get("storeKey") or not data.get("saleReference"):
            return self.reply(400, {"message": "storeKey and saleReference are required"})
        if data["saleReference"] in references:
            return self.reply(409, {"message": "saleReference %s already used" % data["saleReference"]})
        references.add(data["saleReference"])
        sale = {"saleId": str(uuid.uuid4()), "nsu": next_nsu(), "date": now(),
                "status": "FINALIZED" if data.get("completed") else "PENDING",
                "storeKey": data["storeKey"], "terminalId": data.get("terminalId"),
                "saleReference": data["saleReference"], "info": data.get("info"), "payments": []}
        sales[sale["saleId"]] = sale
        amount = (data.get("info") or {}).get("netAmount")
        print("sale %s %s reference %s amount %s" % (sale["saleId"], sale["status"], sale["saleReference"], amount), flush=True)
        return self.reply(201, self.view(sale))

    def send_code(self, cpf):
        if len(cpf) != 11:
            return self.reply(400, {"message": "invalid CPF"})
        codes[cpf] = "%06d" % random.randint(0, 999999)
        print("SMS to CPF %s: code %s" % (cpf, codes[cpf]), flush=True)
        return self.reply(200, {"status": "SENT", "date": now()})

    def pay(self, sale_id, data):
        sale = sales.get(sale_id)
        if sale is None:
            return self.reply(404, {"message": "sale %s not found" % sale_id})
        if sale["status"] != "PENDING":
            return self.reply(409, {"message": "sale %s is %s" % (sale_id, sale["status"])})
        cred = data.get("credentials") or {}
        cpf = digits(cred.get("user"))
        sent = codes.get(cpf)
        if sent is None or str(cred.get("code") or "").zfill(6) != sent:
            return self.reply(401, {"message": "invalid code for CPF %s" % cpf})
        del codes[cpf]
        payment = {"paymentId": str(uuid.uuid4()), "status": "FINALIZED", "amount": data.get("amount"),
                   "type": data.get("type"), "paymentReference": data.get("paymentReference"), "nsu": next_nsu()}
        sale["payments"].append(payment)
        print("payment %s of sale %s amount %s by CPF %s" % (payment["paymentId"], sale_id, payment["amount"], cpf), flush=True)
        return self.reply(201, {"saleId": sale_id, "paymentId": payment["paymentId"], "status": payment["status"],
                                "nsu": payment["nsu"], "date": now()})

    def finish_sale(self, sale_id, data):
        sale = sales.get(sale_id)
        if sale is None:
            return self.reply(404, {"message": "sale %s not found" % sale_id})
        if sale["status"] == "CANCELED":
            return self.reply(409, {"message": "sale %s is CANCELED" % sale_id})
        sale["info"] = data
        sale["status"] = "FINALIZED"
        print("sale %s %s reference %s amount %s" % (sale_id, sale["status"], sale["saleReference"], data.get("netAmount")), flush=True)
        return self.reply(200, self.view(sale))

    def cancel(self, sale_id, payment_id):
        sale = sales.get(sale_id)
        if sale is None:
            return self.reply(404, {"message": "sale %s not found" % sale_id})
        if payment_id is None:
            sale["status"] = "CANCELED"
            return self.reply(200, self.view(sale))
        for payment in sale["payments"]:
            if payment["paymentId"] == payment_id:
                payment["status"] = "CANCELED"
                return self.reply(200, {"saleId": sale_id, "paymentId": payment_id, "status": "CANCELED",
                                        "nsu": payment["nsu"], "date": now()})
        return self.reply(404, {"message": "payment %s not found" % payment_id})

    @staticmethod
    def view(sale):
        return {"saleId": sale["saleId"], "status": sale["status"], "nsu": sale["nsu"], "date": sale["date"]}

    def do_GET(self):
        self.handle_call("GET")

    def do_POST(self):
        self.handle_call("POST")

    def do_PUT(self):
        self.handle_call("PUT")

    def do_DELETE(self):
        self.handle_call("DELETE")


if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else int(os.environ.get("BEBLUE_PORT", "8091"))
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
