"""Stand-in for VU Titler's HTTP API (port 5005), as ZentaLix calls it.

GET /json        {"templates": [{"name", "modules": [{"name", "type", "text"}]}]}
GET /control?template=<name>&module=<name>&action=settext&value=<text>[&key=<key>]
                 sets the text of that textblock module; the next GET /json shows it.
The templates and the key are loaded from titler.json and kept in memory. When the key there
is not empty, /control wants it (403 otherwise); an unknown template or module answers 404,
another action or a module that is no textblock 400.
"""
import json
import threading


class TitlerStandIn:
    name = "VU Titler"
    default_port = 5005
    data_file = "titler.json"

    def __init__(self, path):
        with open(path, encoding="utf-8") as f:
            data = json.load(f)
        self.key = data.get("key", "")
        self.templates = data["templates"]
        self.lock = threading.Lock()

    def handle(self, method, path, query, body):
        with self.lock:
            if method == "GET" and path == "/json":
                return 200, "application/json", json.dumps({"templates": self.templates})
            if method == "GET" and path == "/control":
                if self.key and query.get("key") != self.key:
                    return 403, "text/plain", "Wrong key"
                if query.get("action") != "settext" or "value" not in query:
                    return 400, "text/plain", "Expected action=settext and a value"
                name = query.get("template", "")
                template = next((t for t in self.templates if t.get("name") == name), None)
                if template is None:
                    return 404, "text/plain", "Unknown template: " + name
                name = query.get("module", "")
                module = next((m for m in template.get("modules", []) if m.get("name") == name), None)
                if module is None:
                    return 404, "text/plain", "Unknown module: " + name
                if module.get("type") != "textblock":
                    return 400, "text/plain", "Not a textblock: " + name
                module["text"] = query["value"]
                return 200, "text/plain", "OK"
        return 404, "text/plain", "Not found: " + path
