namespace GalmeTor.Core.UI
{
    /// <summary>
    /// The button that closed frmErrore; Errore.ApriGestioneErrori closes the caller on Terminate.
    /// </summary>
    internal enum frmErroreResult
    {
        Terminate = 1,
        Continue,
        Report
    }
}
