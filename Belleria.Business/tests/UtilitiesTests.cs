/*
 * Pins the entity rules that the jobs depend on. Name is the text after CN= up to the next comma;
 * only an exact uppercase CN= matches. Stored is true only for the file-path constructor. MetaData
 * properties and Info share one store, so the last write wins.
 */
using Belleria.Utilities.Entities;
using Xunit;

namespace Belleria.Tests
{
    /// <summary>
    /// Reglas de las entidades de Belleria.Utilities en las que se apoyan los trabajos
    /// </summary>
    public class UtilitiesTests
    {
        [Fact]
        public void ElNombreEsElCnHastaLaSiguienteComa()
        {
            Assert.Equal("Ana Ruiz", new DigitalCertificate("01", "CN=Ana Ruiz, O=Org, C=ES").Name);
            Assert.Equal("Ana", new DigitalCertificate("01", "O=Org, CN=Ana").Name);
            // With a lowercase cn= there is no match, so Name stays the whole subject.
            Assert.Equal("cn=ana, O=Org", new DigitalCertificate("01", "cn=ana, O=Org").Name);
        }

        [Fact]
        public void SoloElCertificadoDeFicheroEstaGuardado()
        {
            Assert.True(new DigitalCertificate("firma.pfx").Stored);
            Assert.False(new DigitalCertificate("01", "CN=Ana").Stored);
        }

        [Fact]
        public void CadaMetadatoSePuedeCambiar()
        {
            MetaData metaData = new MetaData();
            // Setting the Title property after an Info write replaces the value, and a second
            // Author write replaces the first.
            metaData.Info["Title"] = "Leido";
            metaData.Title = "Firmado";
            metaData.Author = "Ana";
            metaData.Author = "Luis";
            Assert.Equal("Firmado", metaData.Info["Title"]);
            Assert.Equal("Luis", metaData.Info["Author"]);
        }
    }
}
