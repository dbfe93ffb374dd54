"""Stand-in for the usage web API that gf_POSTUsageDataUsingWebAPI posts to.
Binds to 127.0.0.1, takes a POSTed JSON array with a Basic Authorization header, keeps the records
in memory and answers how many it stored. A wrong user or password gets 401.
Usage: python3 server.py PORT USER PASSWORD"""
import base64, json, sys
from http.server import BaseHTTPRequestHandler, HTTPServer

port, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3]
expected = "Basic " + base64.b64encode(f"{user}:{password}".encode()).decode()
records = []


class Handler(BaseHTTPRequestHandler):
    def answer(self, code, text):
        body = text.encode()
        self.send_response(code)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_POST(self):
        data = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if self.headers.get("Authorization") != expected:
            return self.answer(401, '"Unauthorized"')
        try:
            posted = json.loads(data.decode("utf-8"))
        except ValueError:
            return self.answer(400, '"Not JSON"')
        if not isinstance(posted, list):
            return self.answer(400, '"Not a JSON array"')
        records.extend(posted)
        self.answer(200, json.dumps({"stored": len(posted), "total": len(records)}))


HTTPServer(("127.0.0.1", port), Handler).serve_forever()
