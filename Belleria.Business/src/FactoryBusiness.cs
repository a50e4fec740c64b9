/*
 * Returns business objects behind their interfaces, creating a new instance on each call, so
 * callers never share one.
 */
using Belleria.Utilities.Interfaces;

namespace Belleria.Business
{
    public static class FactoryBusiness
    {
        public static IDigitalCertificate GetDigitalCertificateBusiness()
        {
            return new DigitalCertificateBusiness();
        }
        public static IPdfFile GetPdfFileBusiness()
        {
            return new PdfFileBusiness();
        } 
    }
}
