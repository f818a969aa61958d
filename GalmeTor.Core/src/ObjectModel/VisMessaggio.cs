/*
 * A plain data object for one message record, with a private field behind each read-write property
 * and no logic of its own.
 */
using System;

namespace GalmeTor.Core.ObjectModel
{
    public class VisMessaggio
    {
        private long _idMess;
        private string _username;
        private DateTime _data;
        private long _iddoc;
        private string _codDitta;
        private int _anno;
        private int _idapp;

        public long IdMess { get => _idMess; set => _idMess = value; }
        public string Username { get => _username; set => _username = value; }
        public DateTime Data { get => _data; set => _data = value; }
        public long Iddoc { get => _iddoc; set => _iddoc = value; }
        public string CodDitta { get => _codDitta; set => _codDitta = value; }
        /// <summary>
        /// Anno and Idapp are int here but short in DatiGlobali, so values copied from there widen
        /// without a cast.
        /// </summary>
        public int Anno { get => _anno; set => _anno = value; }
        public int Idapp { get => _idapp; set => _idapp = value; }
    }
}
