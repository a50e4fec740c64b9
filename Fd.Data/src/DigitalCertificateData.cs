/*
 * Reads every certificate in the current user's personal store and maps each one to a
 * DigitalCertificate built from its serial number and subject, which the tests match by serial
 * number.
 */
using Belleria.Utilities.Entities;
using Belleria.Utilities.Interfaces;
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;

namespace Fd.Data
{
    /// <summary>
    /// Certificados digitales del almacén personal del usuario actual
    /// </summary>
    public class DigitalCertificateData : Belleria.Utilities.Interfaces.IDigitalCertificate
    {
        List<DigitalCertificate> IDigitalCertificate.GetAllDigitalCertificates()
        {
            List<DigitalCertificate> certificados = new List<DigitalCertificate>();
            X509Store almacen = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            // Read-only access is enough for listing, and the finally block closes the store even
            // if enumeration throws; an empty store gives an empty list.
            almacen.Open(OpenFlags.ReadOnly);
            try
            {
                foreach (X509Certificate2 certificado in almacen.Certificates)
                    certificados.Add(new DigitalCertificate(certificado.SerialNumber, certificado.Subject));
            }
            finally
            {
                almacen.Close();
            }
            return certificados;
        }
    }
}
