"""Stand-in for vMix's HTTP API (port 8088), as GoStreamTimer and ZentaLix call it.

GET /api                      the vMix XML: <vmix><inputs><input number= title= key= type=>
                              <text name="X.Text">value</text>...</input></inputs></vmix>
GET /api/?Function=SetText&Input=<number, title or key>&SelectedName=<name>&Value=<text>
                              sets that text field; the next GET /api shows it.
The inputs are loaded from vmix.xml and kept in memory; an unknown input or field answers 404.
"""
import threading
import xml.etree.ElementTree as ET


class VmixStandIn:
    name = "vMix"
    default_port = 8088
    data_file = "vmix.xml"

    def __init__(self, path):
        self.root = ET.parse(path).getroot()
        self.lock = threading.Lock()

    def handle(self, method, path, query, body):
        if method != "GET" or path.rstrip("/") != "/api":
            return 404, "text/plain", "Not found: " + path
        with self.lock:
            function = query.get("Function")
            if function is None:
                return 200, "text/xml", ET.tostring(self.root, encoding="unicode")
            if function.lower() != "settext":
                return 400, "text/plain", "Unknown function: " + function
            for param in ("Input", "SelectedName"):
                if param not in query:
                    return 400, "text/plain", "Missing parameter: " + param
            wanted = query["Input"]
            found = [i for i in self.root.iter("input") if wanted in (i.get("number"), i.get("title"), i.get("key"))]
            if not found:
                return 404, "text/plain", "Unknown input: " + wanted
            fields = [t for t in found[0].findall("text") if t.get("name") == query["SelectedName"]]
            if not fields:
                return 404, "text/plain", "Unknown text field: " + query["SelectedName"]
            fields[0].text = query.get("Value", "")
            return 200, "text/plain", "Function completed successfully."
