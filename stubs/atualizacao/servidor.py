#!/usr/bin/env python3
"""Stand-in for RenbeRel's update site (the real one can't be reached here). Binds 127.0.0.1 only.
  GET /setup/installrenberel.txt   the version given with --versao (e.g. 1.01.000)
  GET /setup/installrenberel.exe   the stand-in installer's bytes (stubs/Instalador, built by the solution)
Usage: servidor.py --porta 8472 --versao 1.01.000 [--instalador path/to/installrenberel.exe]
"""
import argparse
import os
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

PADRAO = os.path.join(os.path.dirname(os.path.abspath(__file__)), "..", "Instalador", "bin", "Debug", "net48", "installrenberel.exe")


class Pedido(BaseHTTPRequestHandler):
    versao = ""
    instalador = ""

    def do_GET(self):
        if self.path == "/setup/installrenberel.txt":
            corpo, tipo = self.versao.encode(), "text/plain"
        elif self.path == "/setup/installrenberel.exe":
            with open(self.instalador, "rb") as f:
                corpo, tipo = f.read(), "application/octet-stream"
        else:
            self.send_error(404)
            return
        self.send_response(200)
        self.send_header("Content-Type", tipo)
        self.send_header("Content-Length", str(len(corpo)))
        self.end_headers()
        self.wfile.write(corpo)

    def log_message(self, formato, *args):
        pass


def main():
    argumentos = argparse.ArgumentParser()
    argumentos.add_argument("--porta", type=int, default=8472)
    argumentos.add_argument("--versao", required=True)
    argumentos.add_argument("--instalador", default=PADRAO)
    a = argumentos.parse_args()
    Pedido.versao, Pedido.instalador = a.versao, a.instalador
    print("atualizacao: http://127.0.0.1:%d/setup/" % a.porta, flush=True)
    ThreadingHTTPServer(("127.0.0.1", a.porta), Pedido).serve_forever()


if __name__ == "__main__":
    main()
