Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

''' <summary>
''' Pruebas del instalador de certificados ejecutado como lo arranca su usuario
''' </summary>
Public Class InstalacionTests

    ''' <summary>
    ''' Cada certificado de Certificados\Raiz, Intermedios y Otros acaba en su almacén y el programa se cierra solo
    ''' </summary>
    <Fact>
    Public Sub InstalaCadaCertificadoEnSuAlmacenYTermina()
        Dim carpeta As String = AppDomain.CurrentDomain.BaseDirectory
        Dim almacenes As New Dictionary(Of String, StoreName) From {
            {"Raiz", StoreName.Root}, {"Intermedios", StoreName.CertificateAuthority}, {"Otros", StoreName.AddressBook}}
        Try
            Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(carpeta, "CertificateInstaller.exe") & """")
            inicio.UseShellExecute = False
            inicio.EnvironmentVariables("MONO_IOMAP") = "all"
            Using programa As Process = Process.Start(inicio)
                Assert.True(programa.WaitForExit(60000), "El instalador no se ha cerrado solo.")
            End Using
            For Each tipo As String In almacenes.Keys
                For Each fichero As String In Directory.GetFiles(Path.Combine(carpeta, "Certificados", tipo))
                    Dim cert As New X509Certificate2(fichero)
                    Using almacen As New X509Store(almacenes(tipo), StoreLocation.CurrentUser)
                        almacen.Open(OpenFlags.ReadOnly)
                        Assert.True(almacen.Certificates.Contains(cert), fichero & " no está en " & almacenes(tipo).ToString())
                    End Using
                Next
            Next
        Finally
            For Each tipo As String In almacenes.Keys
                For Each fichero As String In Directory.GetFiles(Path.Combine(carpeta, "Certificados", tipo))
                    Using almacen As New X509Store(almacenes(tipo), StoreLocation.CurrentUser)
                        almacen.Open(OpenFlags.ReadWrite)
                        almacen.Remove(New X509Certificate2(fichero))
                    End Using
                Next
            Next
        End Try
    End Sub

End Class
