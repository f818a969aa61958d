/*
 * A plain data holder for one message: its id, title, text, description, app id, year and event
 * name. Each property just reads or writes its backing field, with no validation or defaults
 * beyond the type defaults (0 or null).
 */
using System;

namespace GalmeTor.Core.ObjectModel
{
     public class Messaggio
    {
        private Int64 _idMess;
        private String _titolo;
        private String _mess;
        private String _descrizione;
        private Int32 _idapp;
        private Int32 _anno;
        private String _evento;

        public Int64 IdMess { get { return _idMess; } set { _idMess = value; } }
        public String Titolo { get { return _titolo; } set { _titolo = value; } }
        public String Mess { get { return _mess; } set { _mess = value; } }
        public String Descrizione { get { return _descrizione; } set { _descrizione = value; } }
        public Int32 Idapp { get { return _idapp; } set { _idapp = value; } }
        public Int32 Anno { get { return _anno; } set { _anno = value; } }
        public String Evento { get { return _evento; } set { _evento = value; } }
    }
}
