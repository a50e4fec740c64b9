using Belleria.Utilities.Interfaces;

namespace Fd.Data
{
    /// <summary>
    /// Factoría de la capa de datos; cada método crea un objeto nuevo en cada llamada
    /// </summary>
    public static class FactoryData
    {
        /// <summary>
        /// Acceso a los certificados digitales del usuario
        /// </summary>
        public static IDigitalCertificate GetDigitalCertificateData()
        {
            return new DigitalCertificateData();
        }

        /// <summary>
        /// Acceso a los ficheros pdf
        /// </summary>
        public static IPdfFile GetPdfFileData()
        {
            return new PdfFileData();
        }
    }
}
