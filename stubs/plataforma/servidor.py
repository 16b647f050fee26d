#!/usr/bin/env python3
"""Stand-in for the delivery platform's API that RenbeRel talks to (the real one can't be reached here).

Binds 127.0.0.1 only, keeps its products in memory (seeded from a JSON file) and changes them by what is posted.
Every call must carry `Authorization: Token token=<token>`.
  GET  /api/v1/company                               the company and its name
  GET  /api/v2/products?page[number]=N&page[size]=S  a JSON:API page of products, links.next to the next page
  POST /api/v2/bulk/products                         updates price, stock and paused of the products named by id (ERP code)
  POST /api/v2/bulk/products/create-or-update        creates or updates the products posted (by external_code)
Usage: servidor.py --porta 8471 --token T [--produtos produtos.json] [--empresa NOME] [--tamanho-maximo N]
"""
import argparse
import json
import threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlencode, urlsplit

CAMPOS = ("name", "category_name", "external_code", "ean", "price", "paused", "stock")


class Plataforma:
    def __init__(self, produtos, empresa, tamanho_maximo):
        self.trava = threading.Lock()
        self.produtos = []
        self.proximo_id = 1
        self.empresa = empresa
        self.tamanho_maximo = tamanho_maximo
        for p in produtos:
            self.criar(p)

    def criar(self, dados):
        produto = {"id": str(self.proximo_id), "name": "", "category_name": "", "external_code": "", "ean": "",
                   "price": 0.0, "paused": False, "stock": 0.0}
        self.proximo_id += 1
        produto.update({k: dados[k] for k in CAMPOS if k in dados})
        self.produtos.append(produto)
        return produto

    def por_codigo(self, codigo):
        return next((p for p in self.produtos if p["external_code"] == str(codigo)), None)


class Pedido(BaseHTTPRequestHandler):
    plataforma = None
    token = ""

    def responder(self, status, corpo):
        dados = json.dumps(corpo).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/vnd.api+json")
        self.send_header("Content-Length", str(len(dados)))
        self.end_headers()
        self.wfile.write(dados)

    def rota(self):
        partes = urlsplit(self.path)
        caminho = partes.path[4:] if partes.path.startswith("/api/") else None
        if self.headers.get("Authorization", "") != "Token token=" + self.token:
            self.responder(401, {"errors": [{"status": "401", "title": "Unauthorized"}]})
            return None, None
        return caminho, parse_qs(partes.query)

    def do_GET(self):
        caminho, consulta = self.rota()
        if caminho is None:
            return
        pl = self.plataforma
        if caminho == "/v1/company":
            self.responder(200, {"data": {"id": "1", "type": "companies", "attributes": {"name": pl.empresa}}})
        elif caminho == "/v2/products":
            numero = max(1, int(consulta.get("page[number]", ["1"])[0]))
            tamanho = min(pl.tamanho_maximo, max(1, int(consulta.get("page[size]", ["100"])[0])))
            with pl.trava:
                pagina = pl.produtos[(numero - 1) * tamanho:numero * tamanho]
                ha_mais = numero * tamanho < len(pl.produtos)
                dados = [{"id": p["id"], "type": "products", "attributes": {k: p[k] for k in CAMPOS}} for p in pagina]
            base = "http://%s/api/v2/products?" % self.headers.get("Host")
            link = lambda n: base + urlencode({"page[number]": n, "page[size]": tamanho})
            self.responder(200, {"data": dados, "links": {"self": link(numero), "next": link(numero + 1) if ha_mais else None}})
        else:
            self.responder(404, {"errors": [{"status": "404", "title": "Not Found"}]})

    def do_POST(self):
        caminho, _ = self.rota()
        if caminho is None:
            return
        try:
            tamanho = int(self.headers.get("Content-Length", "0"))
            produtos = json.loads(self.rfile.read(tamanho))["data"]["attributes"]["products"]
        except (ValueError, KeyError, TypeError):
            self.responder(422, {"errors": [{"status": "422", "title": "Invalid document"}]})
            return
        pl = self.plataforma
        with pl.trava:
            if caminho == "/v2/bulk/products":
                atualizados, ausentes = 0, []
                for dados in produtos:
                    produto = pl.por_codigo(dados.get("id"))
                    if produto is None:
                        ausentes.append(dados.get("id"))
                        continue
                    produto.update({k: dados[k] for k in ("price", "stock", "paused") if k in dados})
                    atualizados += 1
                self.responder(202, {"data": {"type": "bulk", "attributes": {"updated": atualizados, "not_found": ausentes}}})
            elif caminho == "/v2/bulk/products/create-or-update":
                criados = atualizados = 0
                for dados in produtos:
                    dados = dict(dados, external_code=str(dados.get("external_code") or dados.get("id")))
                    produto = pl.por_codigo(dados["external_code"])
                    if produto is None:
                        pl.criar(dados)
                        criados += 1
                    else:
                        produto.update({k: dados[k] for k in CAMPOS if k in dados})
                        atualizados += 1
                self.responder(202, {"data": {"type": "bulk", "attributes": {"created": criados, "updated": atualizados}}})
            else:
                self.responder(404, {"errors": [{"status": "404", "title": "Not Found"}]})

    def log_message(self, formato, *args):
        pass


def main():
    argumentos = argparse.ArgumentParser()
    argumentos.add_argument("--porta", type=int, default=8471)
    argumentos.add_argument("--token", required=True)
    argumentos.add_argument("--produtos", default=__file__.rsplit("/", 1)[0] + "/produtos.json")
    argumentos.add_argument("--empresa", default="Mercado Exemplo")
    argumentos.add_argument("--tamanho-maximo", type=int, default=100)
    a = argumentos.parse_args()
    with open(a.produtos, encoding="utf-8") as f:
        Pedido.plataforma = Plataforma(json.load(f), a.empresa, a.tamanho_maximo)
    Pedido.token = a.token
    servidor = ThreadingHTTPServer(("127.0.0.1", a.porta), Pedido)
    print("plataforma: http://127.0.0.1:%d/api" % a.porta, flush=True)
    servidor.serve_forever()


if __name__ == "__main__":
    main()
