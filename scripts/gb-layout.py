#!/usr/bin/env python3
"""Lays out the databases of a GB folder for GalmeTor.Core from the schema that ships with it:
App/GB_Fix.Mdb (table messaggi, with one message) and App/GB_Com.Mdb (table VisualizzaMessaggi),
both SQLite files for the OleDb stand-in, and the upper-case names the code also uses (APP,
GB_COM.MDB) as links, as a Windows disk would give them.
  gb-layout.py GBDIR IDMESS "TEXT" [--sql SERVER DITTA]
--sql adds SqlConnection.gb (its last line names SERVER) and App/Ditte/DITTA/Dati.Mdf: SQL Server mode."""
import os, sqlite3, sys

root = os.path.dirname(os.path.dirname(os.path.abspath(__file__)))
schema = os.path.join(root, "GalmeTor.Core", "src", "Schema")
gb, idmess, text = sys.argv[1], int(sys.argv[2]), sys.argv[3]
app = os.path.join(gb, "App")
os.makedirs(app, exist_ok=True)
for name, sql in (("GB_Fix.Mdb", "GB_Fix.sql"), ("GB_Com.Mdb", "GB_Com.sql")):
    path = os.path.join(app, name)
    if not os.path.exists(path):
        with sqlite3.connect(path) as db, open(os.path.join(schema, sql)) as f:
            db.executescript(f.read())
with sqlite3.connect(os.path.join(app, "GB_Fix.Mdb")) as db:
    db.execute("INSERT OR REPLACE INTO messaggi (IdMess, Anno, Titolo, Descrizione, Messaggio, Idapp, Evento) VALUES (?, 0, '', '', ?, 0, '')", (idmess, text))
for link, target in ((os.path.join(gb, "APP"), "App"), (os.path.join(app, "GB_COM.MDB"), "GB_Com.Mdb")):
    if not os.path.lexists(link):
        os.symlink(target, link)
if "--sql" in sys.argv:
    server, ditta = sys.argv[sys.argv.index("--sql") + 1:sys.argv.index("--sql") + 3]
    with open(os.path.join(gb, "SqlConnection.gb"), "w") as f:
        f.write("; SQL Server of the shared database\n" + server + "\n")
    os.makedirs(os.path.join(app, "Ditte", ditta), exist_ok=True)
    open(os.path.join(app, "Ditte", ditta, "Dati.Mdf"), "a").close()
