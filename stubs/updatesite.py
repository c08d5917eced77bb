#!/usr/bin/env python3
"""Stand-in for the update site (http://updates.example/...), which can't be reached here.
Serves the files of FOLDER on 127.0.0.1:PORT by the URL's path under FOLDER, for plain and
proxied requests (GET http://host/path), 404 for a missing file.
Usage: python3 stubs/updatesite.py FOLDER PORT"""
import functools
import sys
import urllib.parse
from http.server import SimpleHTTPRequestHandler, ThreadingHTTPServer


class Handler(SimpleHTTPRequestHandler):
    def translate_path(self, path):
        return super().translate_path(urllib.parse.urlsplit(path).path)


folder, port = sys.argv[1], int(sys.argv[2])
ThreadingHTTPServer(("127.0.0.1", port), functools.partial(Handler, directory=folder)).serve_forever()
