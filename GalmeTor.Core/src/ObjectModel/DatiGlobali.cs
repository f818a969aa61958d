/*
 * Holds the session context that VisualizzaMessaggio fills before opening the message form:
 * database path, company code, user, application id and year.
 */
namespace GalmeTor.Core.ObjectModel
{
    public class DatiGlobali
    {
        private string _pathGB;
        private string _ditta;
        private string _utente;
        private short _idapp;
        private short _anno;

        public string PathGb { get => _pathGB; set => _pathGB = value; }
        public string Ditta { get => _ditta; set => _ditta = value; }
        public string Utente { get => _utente; set => _utente = value; }
        /// <summary>
        /// Idapp and Anno are short here, matching the Int16 parameters they are copied from.
        /// </summary>
        public short Idapp { get => _idapp; set => _idapp = value; }
        public short Anno { get => _anno; set => _anno = value; }
    }
}
