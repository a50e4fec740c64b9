using System.Collections.Generic;
using System.Utilities.Interfaces;
using Belleria.Utilities.Entities;
using System.Security.Cryptography.X509Certificates;

namespace Belleria.Utilities.Interfaces
{
    /// <summary>
    /// Interfaz de certificado digital
    /// </summary>
    public interface IDigitalCertificate : IFluentInterface
    {

        /// <summary>
        /// Metodo que retorna todos los certificados digitales
        /// </summary>
        /// <returns>Lista de certificados digitales</returns>
        List<DigitalCertificate> GetAllDigitalCertificates();
    }
}
