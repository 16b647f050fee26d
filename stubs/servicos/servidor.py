#!/usr/bin/env python3
"""Stand-in for the outside HTTP services the framework library calls (none can be reached here). Binds 127.0.0.1
only; what it receives is appended, one JSON line each, to files in --pasta (the run's own folder).
  ANY  /api/eco                 echoes method, query, headers, body, form fields and files (clsApi)
  POST /api/oauth/token         client credentials (--cliente/--segredo) or a refresh token -> tokens
  GET  /api/protegido           needs "Authorization: Bearer <a token issued here>"
  POST /v3/<domain>/messages    mail API: Basic api:<--chave-mail>, stores the message and its attachments (mail.jsonl)
  POST /services/<hook>         chat webhook: stores the JSON message (webhook.jsonl), answers "ok"
  GET  /send?key&type&number&msg  SMS gateway: stores number and text (sms.jsonl), answers with the message id
  GET  /                        "ok" (internet check)
Usage: servidor.py --porta N --pasta DIR [--cliente ID --segredo S --chave-mail K --chave-sms K]
"""
import argparse
import base64
import email.parser
import email.policy
import json
import os
import secrets
import threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

trava = threading.Lock()
tokens = set()
refresh = set()


def guardar(arquivo, registro):
    with trava, open(os.path.join(Pedido.pasta, arquivo), "a", encoding="utf-8") as f:
        f.write(json.dumps(registro, ensure_ascii=False) + "\n")
        f.flush()
    with open(os.path.join(Pedido.pasta, arquivo), encoding="utf-8") as f:
        return sum(1 for _ in f)


def formulario(tipo, corpo):
    """Fields and files of an urlencoded or multipart body."""
    campos, arquivos = {}, []
    if tipo.startswith("application/x-www-form-urlencoded"):
        campos = {k: v if len(v) > 1 else v[0] for k, v in parse_qs(corpo.decode(), keep_blank_values=True).items()}
    elif tipo.startswith("multipart/form-data"):
        mensagem = email.parser.BytesParser(policy=email.policy.HTTP).parsebytes(
            b"Content-Type: " + tipo.encode() + b"\r\n\r\n" + corpo)
        for parte in mensagem.iter_parts():
            nome = parte.get_param("name", header="content-disposition")
            dados = parte.get_payload(decode=True) or b""
            if parte.get_filename() is not None:
                arquivos.append({"name": nome, "filename": parte.get_filename(), "content_type": parte.get_content_type(),
                                 "size": len(dados), "content": dados.decode("utf-8", "replace")})
            else:
                valor = dados.decode("utf-8", "replace")
                if parte.get_content_maintype() == "multipart":  # a field sent as "multipart/form-data" keeps its line end
                    valor = valor[:-2] if valor.endswith("\r\n") else valor
                campos[nome] = campos[nome] + [valor] if isinstance(campos.get(nome), list) else (
                    [campos[nome], valor] if nome in campos else valor)
    return campos, arquivos


class Pedido(BaseHTTPRequestHandler):
    pasta = cliente = segredo = chave_mail = chave_sms = ""

    def responder(self, status, corpo, tipo="application/json"):
        dados = (json.dumps(corpo) if tipo == "application/json" else corpo).encode()
        self.send_response(status)
        self.send_header("Content-Type", tipo)
        self.send_header("Content-Length", str(len(dados)))
        self.end_headers()
        self.wfile.write(dados)

    def tratar(self):
        partes = urlsplit(self.path)
        consulta = {k: v[0] for k, v in parse_qs(partes.query, keep_blank_values=True).items()}
        corpo = self.rfile.read(int(self.headers.get("Content-Length") or 0))
        tipo = self.headers.get("Content-Type", "")
        campos, arquivos = formulario(tipo, corpo)
        caminho = partes.path
        if caminho == "/api/eco":
            self.responder(200, {"method": self.command, "path": caminho, "query": consulta,
                                 "headers": {k.lower(): v for k, v in self.headers.items()},
                                 "body": corpo.decode("utf-8", "replace"), "form": campos, "files": arquivos})
        elif caminho == "/api/oauth/token" and self.command == "POST":
            dados = dict(campos)
            if tipo.startswith("application/json"):
                dados = json.loads(corpo or b"{}")
            valido = (dados.get("grant_type") == "client_credentials" and dados.get("client_id") == self.cliente
                      and dados.get("client_secret") == self.segredo) or (
                dados.get("grant_type") == "refresh_token" and dados.get("refresh_token") in refresh)
            if not valido:
                self.responder(401, {"error": "invalid_client"})
                return
            acesso, novo = secrets.token_hex(16), secrets.token_hex(16)
            with trava:
                tokens.add(acesso)
                refresh.discard(dados.get("refresh_token"))
                refresh.add(novo)
            self.responder(200, {"access_token": acesso, "token_type": "bearer", "refresh_token": novo,
                                 "access_token_expires_in": 3600})
        elif caminho == "/api/protegido":
            autorizacao = self.headers.get("Authorization", "")
            if autorizacao.startswith("Bearer ") and autorizacao[7:] in tokens:
                self.responder(200, {"ok": True, "method": self.command})
            else:
                self.responder(401, {"error": "invalid_token"})
        elif caminho.startswith("/v3/") and caminho.endswith("/messages") and self.command == "POST":
            esperado = "Basic " + base64.b64encode(("api:" + self.chave_mail).encode()).decode()
            if self.headers.get("Authorization") != esperado:
                self.responder(401, {"message": "Forbidden"})
                return
            if not campos.get("to") or not campos.get("from"):
                self.responder(400, {"message": "'to' and 'from' are required"})
                return
            registro = dict(campos, domain=caminho.split("/")[2],
                            attachments=[{"filename": a["filename"], "size": a["size"]} for a in arquivos])
            numero = guardar("mail.jsonl", registro)
            self.responder(200, {"id": "<%d@%s>" % (numero, registro["domain"]), "message": "Queued. Thank you."})
        elif caminho.startswith("/services/") and self.command == "POST":
            try:
                mensagem = json.loads(corpo)
            except ValueError:
                self.responder(400, "invalid_payload", "text/plain")
                return
            guardar("webhook.jsonl", dict(mensagem, hook=caminho[len("/services/"):]))
            self.responder(200, "ok", "text/plain")
        elif caminho == "/send":
            if consulta.get("key") != self.chave_sms:
                self.responder(200, {"situacao": "ERRO", "codigo": "403", "id": "", "descricao": "CHAVE INVALIDA"})
            elif not consulta.get("number", "").isdigit() or not consulta.get("msg"):
                self.responder(200, {"situacao": "ERRO", "codigo": "400", "id": "", "descricao": "NUMERO OU MENSAGEM INVALIDA"})
            else:
                numero = guardar("sms.jsonl", {"number": consulta["number"], "msg": consulta["msg"], "type": consulta.get("type")})
                self.responder(200, {"situacao": "OK", "codigo": "1", "id": str(numero), "descricao": "MENSAGEM NA FILA"})
        elif caminho == "/":
            self.responder(200, "ok", "text/plain")
        else:
            self.responder(404, {"error": "not found"})

    do_GET = do_POST = do_PUT = do_PATCH = do_DELETE = tratar

    def log_message(self, formato, *args):
        pass


def main():
    a = argparse.ArgumentParser()
    a.add_argument("--porta", type=int, required=True)
    a.add_argument("--pasta", required=True)
    a.add_argument("--cliente", default="cliente-teste")
    a.add_argument("--segredo", default="segredo-teste")
    a.add_argument("--chave-mail", default="YOUR_MAILGUN_API_KEY")
    a.add_argument("--chave-sms", default="YOUR_SMS_API_KEY")
    p = a.parse_args()
    os.makedirs(p.pasta, exist_ok=True)
    Pedido.pasta, Pedido.cliente, Pedido.segredo = p.pasta, p.cliente, p.segredo
    Pedido.chave_mail, Pedido.chave_sms = p.chave_mail, p.chave_sms
    print("servicos: http://127.0.0.1:%d" % p.porta, flush=True)
    ThreadingHTTPServer(("127.0.0.1", p.porta), Pedido).serve_forever()


if __name__ == "__main__":
    main()
