/*
 * Lists digital certificates by forwarding the call to the object from
 * Fd.Data.FactoryData.GetDigitalCertificateData, with no filtering here.
 */
using Belleria.Utilities.Entities;
using Belleria.Utilities.Interfaces;
using System.Collections.Generic;

namespace Belleria.Business
{
    public class DigitalCertificateBusiness : Belleria.Utilities.Interfaces.IDigitalCertificate
    {

        List<DigitalCertificate> IDigitalCertificate.GetAllDigitalCertificates()
        {
            return Fd.Data.FactoryData.GetDigitalCertificateData().GetAllDigitalCertificates();
        }
    }
}
