"""Stand-in for H2R Graphics' HTTP API (localhost:4001), as GoStreamTimer and ZentaLix call it.

GET  /api/projects                               the projects, keyed by project id, each with
                                                 "name" and "cues" (id, type, label, text fields)
POST /h2r-graphics/<project>/updateCue/<cue>     body {"update": {field: value}, "updatedAt": ms}
                                                 sets those fields of the cue
POST /api/<project>/graphic/<cue>/show|hide      sets the cue's "visible"
The projects are loaded from h2r.json and kept in memory; an unknown project, cue or field
answers 404, a body that is not such JSON 400.
"""
import json
import threading
import time
from urllib.parse import unquote


class H2RStandIn:
    name = "H2R Graphics"
    default_port = 4001
    data_file = "h2r.json"

    def __init__(self, path):
        with open(path, encoding="utf-8") as f:
            self.projects = json.load(f)["projects"]
        self.lock = threading.Lock()

    def find_cue(self, project, cue_id):
        if project not in self.projects:
            return None, "Unknown project: " + project
        for cue in self.projects[project].get("cues", []):
            if cue.get("id") == cue_id:
                return cue, None
        return None, "Unknown cue: " + cue_id

    def handle(self, method, path, query, body):
        parts = [unquote(p) for p in path.strip("/").split("/")]
        with self.lock:
            if method == "GET" and parts == ["api", "projects"]:
                return 200, "application/json", json.dumps(self.projects)
            if method == "POST" and len(parts) == 4 and parts[0] == "h2r-graphics" and parts[2] == "updateCue":
                cue, error = self.find_cue(parts[1], parts[3])
                if cue is None:
                    return 404, "text/plain", error
                try:
                    data = json.loads(body or b"null")
                    update = data["update"]
                    if not isinstance(update, dict):
                        raise TypeError
                except (ValueError, TypeError, KeyError):
                    return 400, "text/plain", 'Expected {"update": {field: value}, "updatedAt": ms}'
                for field in update:
                    if field not in cue or field in ("id", "type"):
                        return 404, "text/plain", "Unknown field: " + field
                cue.update(update)
                cue["updatedAt"] = data.get("updatedAt", int(time.time() * 1000))
                return 200, "application/json", json.dumps(cue)
            if method == "POST" and len(parts) == 5 and parts[0] == "api" and parts[2] == "graphic" and parts[4] in ("show", "hide"):
                cue, error = self.find_cue(parts[1], parts[3])
                if cue is None:
                    return 404, "text/plain", error
                cue["visible"] = parts[4] == "show"
                return 200, "application/json", json.dumps(cue)
        return 404, "text/plain", "Not found: " + path
