/*
 * Opens context help through an external GbHelp.exe in the install folder. Apri reduces the
 * caller's many flags to one set of values. CaricaPaginaHelp then chooses one of four page
 * addresses: by document, by mask with Matrice, by mask with MatriceF1, or by button name. It
 * writes that address, the user and the machine name to a per-user, per-machine text file, then
 * starts GbHelp.exe with the same three values joined by commas.
 */
using System;
using GalmeTor.Core;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
namespace GalmeTor.Core
{
    /// <summary>
    /// Il funzionamento dello stesso consiste nel richiamare il programma GBHelp ed aprire la relativa pagina web 
    /// dove è presente  l'help in linea, il tutto congestionato attraverso un file di testo appositamente preparato 
    /// per il programma di help.
    /// </summary>
    public static class Help
    {
        /// <summary>
        /// noApp and noAnno zero the app id and year, and fromF1 decides which of the two matrix
        /// slots receives matrice. The idDoc-related arguments are forwarded only when idDoc is
        /// nonzero.
        /// </summary>
        public static void Apri(String userName, String pathGb, Int64 idApp, Int32 anno, String codiceCliente, 
            String codMsk, String nomeBottone, Int64 idDoc, Int32 matrice,Boolean noApp, Boolean fromF1,Form mrmSorg,Boolean noAnno,Int32 annoPerIdDoc,Int32 idAppPerIdDoc,String codMskPerIdDoc,Int32 matricePerIdDoc)
        {
           String indirizzo = "";
           String selezioneProgramma = "";
           Int64 CodAppDoc = 0;
           Int64 iddoc = 0;

           Int32 matriceF1 = 0;
           Int32 matriceMask = 0;
           Int32 AnnoDoc = 0;
           Int32 MatriceDoc = 0;
           String CodiceMskDoc = "";
           Int32 IdAppDOc = 0;
           Int32 AnnoAppo = 0;
               
            // With idApp equal to 0, iddoc and both matrices stay 0, so the page can only be
            // chosen by button name or by mask.
            if(idApp!=0)
            {
                indirizzo = "";
                selezioneProgramma = nomeBottone;
                if (noApp == false)
                    CodAppDoc = idApp;
                else
                    CodAppDoc = 0;
                
                iddoc = idDoc;
                // The document-specific year, app, mask and matrix values are copied only for a
                // nonzero idDoc. Otherwise they stay at 0 or "".
                if (idDoc != 0)
                { 
               
                   AnnoDoc = annoPerIdDoc;
                   CodiceMskDoc = codMskPerIdDoc;
                   IdAppDOc = idAppPerIdDoc;
                   MatriceDoc = matricePerIdDoc;
                }


                // Example: matrice 3 with fromF1 true gives matriceF1 = 3 and matriceMask = 0.
                // This later selects the MatriceF1 address.
                if (fromF1 == false)
                {
                    matriceMask = matrice;
                    matriceF1 = 0;
                }
                else
                {
                    matriceF1 = matrice;
                    matriceMask = 0;
                }


                // selezioneProgramma already holds nomeBottone. With a nonzero matrix, only the
                // mask code is added as indirizzo.
                if (matrice == 0)
                {
                    indirizzo = "";
                    selezioneProgramma = nomeBottone;
                }
                else
                {
                    indirizzo = codMsk;
                }


                if (noAnno == false)
                    AnnoAppo = anno;
                else
                    AnnoAppo = 0;

                // apro la pagina di help 

                CaricaPaginaHelp(userName, codiceCliente, pathGb, iddoc, CodAppDoc, AnnoAppo, indirizzo, matriceMask,
                                 matriceF1, selezioneProgramma, AnnoDoc, IdAppDOc, CodiceMskDoc, MatriceDoc);
            }
            else
            {
                // This branch passes the initial zeros for the document and both matrices, so only
                // the year and button name vary.
                indirizzo = "";
                selezioneProgramma = nomeBottone;
                CodAppDoc = 0;
                if (noAnno == false)
                    AnnoAppo = anno;
                else
                    AnnoAppo = 0;
                // apro la pagina di help 

                CaricaPaginaHelp(userName, codiceCliente, pathGb, iddoc, CodAppDoc, AnnoAppo, indirizzo, matriceMask, matriceF1, selezioneProgramma, AnnoDoc, IdAppDOc, CodiceMskDoc, MatriceDoc);

            }

        }

        private static void CaricaPaginaHelp(String userName, String codiceCliente, String pathGb, Int64 idDoc, Int64 idApp, Int32 anno, String codMsk, Int64 matrice, Int64 matriceF1, String nomeBottone, Int32 annoPerIdDoc,Int32 idAppPerIdDoc,String codMskPerIdDoc, Int32 matricePerIdDoc)
        {
            /// Apertura programma GBHelp:
            /// GBHelp.exe indirizzo,userName,codiceMachina

            String pathApertura = String.Empty;
            // If GbHelp.exe is not found, the method returns silently: no file is written and no
            // process is started.
            if (File.Exists(pathGb + "\\GbHelp.exe"))
            {
                // A nonzero document id takes priority over the mask and button choices.
                if (idDoc != 0)
                {
                    pathApertura = String.Format("http://www.helpdesk.example/docweb.asp?iddoc={0}&IdGruppo=0&CodCli={1}&AnnoDoc={2}&IdAppDoc={3}&CodMskDoc={4}&MatriceDoc={5}",
             idDoc, codiceCliente, annoPerIdDoc, idAppPerIdDoc, codMskPerIdDoc, matricePerIdDoc);
                }
                else
                {
                    // Apri always passes nomeBottone here, so the mask address is used only when
                    // the caller's button name is empty. In that case a nonzero matriceF1 selects
                    // the F1 variant.
                    if (nomeBottone == String.Empty)
                    {
                        if (matriceF1 == 0)
                            pathApertura = String.Format("http://www.helpdesk.example/docweb.asp?idapp={0}&Anno={1}&CodMsk={2}&IdGruppo=0&Matrice={3}&CodCli={4}", idApp, anno, codMsk, matrice, codiceCliente);
                        else
                            pathApertura = String.Format("http://www.helpdesk.example/docweb.asp?idapp={0}&Anno={1}&CodMsk={2}&IdGruppo=0&MatriceF1={3}&CodCli={4}", idApp, anno, codMsk, matriceF1, codiceCliente);
                    }
                    else
                    {
                        pathApertura = String.Format("http://www.helpdesk.example/docweb.asp?idapp={0}&Anno={1}&NomeBott={2}&IdGruppo=0&CodCli={3}", idApp, anno, nomeBottone, codiceCliente);

                    }
                }

                // pathGb is prefixed without a separator. One file per user and machine keeps
                // concurrent users from overwriting each other's request.
                String fileDaAprire = String.Format("{0}GbHelp_LinkOpen_{1}_{2}.txt", pathGb, userName, Environment.MachineName);
                // The file is created if missing, then fully overwritten by the StreamWriter
                // below.
                if (File.Exists(fileDaAprire) == false)
                {
                    FileStream Creafile = System.IO.File.Create(fileDaAprire);
                    Creafile.Close();
                }
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(fileDaAprire))
                {
                    // Each line carries a "$$n-" prefix: 1 is the address, 2 is the user, 3 is the
                    // machine name.
                    sw.WriteLine("$$1-" + pathApertura);
                    sw.WriteLine("$$2-" + userName);
                    sw.WriteLine("$$3-" + Environment.MachineName);
                    sw.Close();
                }

                System.Diagnostics.Process myProcess = new System.Diagnostics.Process();
                myProcess.EnableRaisingEvents = false;
                myProcess.StartInfo.UseShellExecute = false;
                myProcess.StartInfo.RedirectStandardOutput = true;
                myProcess.StartInfo.FileName = pathGb + "GbHelp.exe";
                // The same three values also go on the command line, separated by commas.
                myProcess.StartInfo.Arguments = pathApertura + "," + userName + "," + Environment.MachineName;
                myProcess.Start();
            }
        }
    }
}
