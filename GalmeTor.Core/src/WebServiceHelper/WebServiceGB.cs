/*
 * Builds a SOAP client for the remote data-access web service, using a binding and an endpoint set
 * in code rather than read from configuration.
 */
using GalmeTor.Core.it.galmetor.www;
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Text;

namespace GalmeTor.Core.WebServiceHelper
{
    class WebServiceGb
    {

        internal static Service1SoapClient CreateWebServiceInstance()
        {
            // Connection setup and sending each time out after one minute, receiving after ten.
            // Messages are buffered UTF-8 text, and the system default proxy is used.
            var myBinding = new BasicHttpBinding()
            {
                SendTimeout = TimeSpan.FromMinutes(1),
                OpenTimeout = TimeSpan.FromMinutes(1),
                CloseTimeout = TimeSpan.FromMinutes(1),
                ReceiveTimeout = TimeSpan.FromMinutes(10),
                AllowCookies = false,
                BypassProxyOnLocal = false,
                HostNameComparisonMode = HostNameComparisonMode.StrongWildcard,
                MessageEncoding = WSMessageEncoding.Text,
                TextEncoding = Encoding.UTF8,
                TransferMode = TransferMode.Buffered,
                UseDefaultWebProxy = true
            };

            EndpointAddress myEndpointAddress = new EndpointAddress("http://www.servizi-online.example/wsservizi/wsaccessodati.asmx");

            // A new client is made on every call, so the caller owns it and must close it.
            return new Service1SoapClient(myBinding, myEndpointAddress);
        }

    }
}
