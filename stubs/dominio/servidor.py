#!/usr/bin/env python3
"""Stand-in for the fiscal document platform that Torronex's Dominio class calls (can't be reached here). Binds
127.0.0.1 only and keeps its tokens and batches in memory.
  POST /oauth/token       Basic client credentials; JSON grant_type authorization_code (code, single use) or
                          refresh_token (rotated: each refresh token works once) -> access and refresh tokens
  POST /batches           Bearer token; multipart with a "query" part and file[] parts -> the stored batch's id
  GET  /batches/<id>      Bearer token; the stored batch with its files
Usage: servidor.py --porta N [--cliente YOUR_CLIENT_ID --segredo YOUR_CLIENT_SECRET]
"""
import argparse
import base64
import email.parser
import email.policy
import json
import secrets
import threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

trava = threading.Lock()
codigos_usados, acessos, renovacoes, lotes = set(), set(), set(), {}


class Pedido(BaseHTTPRequestHandler):
    credencial = ""

    def responder(self, status, corpo):
        dados = json.dumps(corpo).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(dados)))
        self.end_headers()
        self.wfile.write(dados)

    def autorizado(self):
        valor = self.headers.get("Authorization", "")
        if valor.startswith("Bearer ") and valor[7:] in acessos:
            return True
        self.responder(401, {"error": "invalid_token"})
        return False

    def do_POST(self):
        corpo = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        if self.path == "/oauth/token":
            if self.headers.get("Authorization") != self.credencial:
                self.responder(401, {"error": "invalid_client"})
                return
            try:
                pedido = json.loads(corpo)
            except ValueError:
                self.responder(400, {"error": "invalid_request"})
                return
            with trava:
                if pedido.get("grant_type") == "authorization_code" and pedido.get("code") and pedido["code"] not in codigos_usados:
                    codigos_usados.add(pedido["code"])
                elif pedido.get("grant_type") == "refresh_token" and pedido.get("refresh_token") in renovacoes:
                    renovacoes.discard(pedido["refresh_token"])
                else:
                    self.responder(400, {"error": "invalid_grant"})
                    return
                acesso, renovacao = secrets.token_urlsafe(24), secrets.token_urlsafe(24)
                acessos.add(acesso)
                renovacoes.add(renovacao)
            self.responder(200, {"access_token": acesso, "refresh_token": renovacao, "token_type": "Bearer", "expires_in": 3600})
        elif self.path == "/batches":
            if not self.autorizado():
                return
            tipo = self.headers.get("Content-Type", "")
            if not tipo.startswith("multipart/form-data"):
                self.responder(415, {"error": "multipart expected"})
                return
            mensagem = email.parser.BytesParser(policy=email.policy.HTTP).parsebytes(
                b"Content-Type: " + tipo.encode() + b"\r\n\r\n" + corpo)
            consulta, arquivos = None, []
            for parte in mensagem.iter_parts():
                nome = parte.get_param("name", header="content-disposition")
                dados = (parte.get_payload(decode=True) or b"").decode("utf-8", "replace")
                if nome == "query":
                    consulta = json.loads(dados.strip())
                elif nome == "file[]":
                    arquivos.append(dados)
            if consulta is None or not arquivos:
                self.responder(400, {"error": "query and file[] are required"})
                return
            with trava:
                lote = {"id": secrets.token_hex(8), "query": consulta, "status": "RECEIVED",
                        "files": [{"index": i, "size": len(a), "content": a} for i, a in enumerate(arquivos)]}
                lotes[lote["id"]] = lote
            self.responder(201, {"id": lote["id"], "status": lote["status"], "files": len(arquivos)})
        else:
            self.responder(404, {"error": "not found"})

    def do_GET(self):
        if not self.path.startswith("/batches/"):
            self.responder(404, {"error": "not found"})
            return
        if not self.autorizado():
            return
        lote = lotes.get(self.path[len("/batches/"):])
        if lote is None:
            self.responder(404, {"error": "batch not found"})
        else:
            self.responder(200, lote)

    def log_message(self, formato, *args):
        pass


def main():
    a = argparse.ArgumentParser()
    a.add_argument("--porta", type=int, required=True)
    a.add_argument("--cliente", default="YOUR_CLIENT_ID")
    a.add_argument("--segredo", default="YOUR_CLIENT_SECRET")
    p = a.parse_args()
    Pedido.credencial = "Basic " + base64.b64encode((p.cliente + ":" + p.segredo).encode()).decode()
    print("dominio: http://127.0.0.1:%d" % p.porta, flush=True)
    ThreadingHTTPServer(("127.0.0.1", p.porta), Pedido).serve_forever()


if __name__ == "__main__":
    main()
