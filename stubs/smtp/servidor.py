#!/usr/bin/env python3
"""Stand-in SMTP receiver (no mail server can be reached here). Binds 127.0.0.1 only; offers STARTTLS when given a
certificate and AUTH PLAIN/LOGIN, and appends each message, one JSON line, to DIR/smtp.jsonl: sender, recipients
(To, Cc and Bcc alike), subject, attachments, whether TLS was on and the user who logged in.
Usage: servidor.py --porta 587 --pasta DIR [--certificado cert.pem --chave key.pem]
"""
import argparse
import base64
import email
import email.policy
import json
import os
import socketserver
import ssl
import threading

trava = threading.Lock()


class Sessao(socketserver.StreamRequestHandler):
    contexto = None
    pasta = ""

    def dizer(self, linha):
        self.wfile.write((linha + "\r\n").encode())
        self.wfile.flush()

    def ler(self):
        linha = self.rfile.readline(65536)
        return linha.decode("utf-8", "replace").rstrip("\r\n") if linha else None

    def handle(self):
        self.tls, self.usuario, self.remetente, self.destinos = False, "", "", []
        self.dizer("220 127.0.0.1 ESMTP stand-in")
        while True:
            linha = self.ler()
            if linha is None:
                return
            comando = linha[:4].upper()
            argumento = linha[5:] if len(linha) > 4 else ""
            if comando in ("EHLO", "HELO"):
                recursos = ["AUTH PLAIN LOGIN", "8BITMIME"]
                if self.contexto and not self.tls:
                    recursos.insert(0, "STARTTLS")
                if comando == "HELO":
                    self.dizer("250 127.0.0.1")
                else:
                    self.dizer("250-127.0.0.1")
                    for i, r in enumerate(recursos):
                        self.dizer(("250 " if i == len(recursos) - 1 else "250-") + r)
            elif linha.upper() == "STARTTLS" and self.contexto and not self.tls:
                self.dizer("220 Ready to start TLS")
                self.request = self.contexto.wrap_socket(self.request, server_side=True)
                self.rfile = self.request.makefile("rb")
                self.wfile = self.request.makefile("wb")
                self.tls = True
            elif comando == "AUTH":
                partes = argumento.split()
                if partes and partes[0].upper() == "PLAIN":
                    dados = partes[1] if len(partes) > 1 else (self.dizer("334 ") or self.ler())
                    self.usuario = base64.b64decode(dados).split(b"\0")[1].decode()
                else:
                    self.dizer("334 VXNlcm5hbWU6")
                    self.usuario = base64.b64decode(self.ler()).decode()
                    self.dizer("334 UGFzc3dvcmQ6")
                    self.ler()
                self.dizer("235 2.7.0 Authentication successful")
            elif comando == "MAIL":
                self.remetente, self.destinos = argumento.split(":", 1)[1].strip().split()[0].strip("<>"), []
                self.dizer("250 OK")
            elif comando == "RCPT":
                self.destinos.append(argumento.split(":", 1)[1].strip().split()[0].strip("<>"))
                self.dizer("250 OK")
            elif comando == "DATA":
                self.dizer("354 End data with <CR><LF>.<CR><LF>")
                linhas = []
                while True:
                    l = self.rfile.readline(1 << 20)
                    if l in (b".\r\n", b".\n", b""):
                        break
                    linhas.append(l[1:] if l.startswith(b"..") else l)
                self.guardar(b"".join(linhas))
                self.dizer("250 OK: queued")
            elif comando == "RSET":
                self.remetente, self.destinos = "", []
                self.dizer("250 OK")
            elif comando == "NOOP":
                self.dizer("250 OK")
            elif comando == "QUIT":
                self.dizer("221 Bye")
                return
            else:
                self.dizer("502 Command not implemented")

    def guardar(self, dados):
        mensagem = email.message_from_bytes(dados, policy=email.policy.default)
        anexos = [{"filename": p.get_filename(), "size": len(p.get_payload(decode=True) or b"")}
                  for p in mensagem.iter_attachments()] if mensagem.is_multipart() else []
        corpo = mensagem.get_body(("html", "plain"))
        registro = {"from": self.remetente, "rcpt": self.destinos, "subject": str(mensagem["subject"] or ""),
                    "to": str(mensagem["to"] or ""), "cc": str(mensagem["cc"] or ""),
                    "html": corpo.get_content() if corpo is not None else "",
                    "attachments": anexos, "tls": self.tls, "user": self.usuario}
        with trava, open(os.path.join(self.pasta, "smtp.jsonl"), "a", encoding="utf-8") as f:
            f.write(json.dumps(registro, ensure_ascii=False) + "\n")


class Servidor(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    a = argparse.ArgumentParser()
    a.add_argument("--porta", type=int, default=587)
    a.add_argument("--pasta", required=True)
    a.add_argument("--certificado")
    a.add_argument("--chave")
    p = a.parse_args()
    os.makedirs(p.pasta, exist_ok=True)
    Sessao.pasta = p.pasta
    if p.certificado:
        Sessao.contexto = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
        Sessao.contexto.load_cert_chain(p.certificado, p.chave)
        # Mono's TLS client signs only with algorithms OpenSSL 3 rates below its default security level.
        Sessao.contexto.set_ciphers("DEFAULT:@SECLEVEL=0")
    print("smtp: 127.0.0.1:%d" % p.porta, flush=True)
    Servidor(("127.0.0.1", p.porta), Sessao).serve_forever()


if __name__ == "__main__":
    main()
