/*
 * Data contracts behind MessaggioManager: loading a Messaggio by id, disabling a message display,
 * and deciding whether to show a message.
 */
using System;
using GalmeTor.Core.ObjectModel;

namespace GalmeTor.Core.DAL.DAOInterface
{
    public interface IMessaggio
    {
        Messaggio CaricaMessaggio(Int64 idMess);
    }
    public interface IVisualizzaMessaggio
    {

        void DisabilitaMessaggio(VisMessaggio visMess, ref bool messaggioDisabilitato);
        bool DareMessaggio(DatiGlobali datiglob, Int32 idmess);


    }
}
