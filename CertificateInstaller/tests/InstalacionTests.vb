Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

''' <summary>
''' Pruebas del instalador de certificados ejecutado como lo arranca su usuario
''' </summary>
Public Class InstalacionTests

    ''' <summary>
    ''' Cada certificado de las carpetas de Certificados que haya junto al programa acaba en su almacén, aunque falten
    ''' las otras carpetas, y el programa se cierra solo
    ''' </summary>
    <Theory>
    <InlineData("Raiz,Intermedios,Otros")>
    <InlineData("Otros")>
    Public Sub InstalaCadaCertificadoEnSuAlmacenYTermina(ByVal tipos As String)
        ' Folder of the test build, which holds the built installer and the sample Certificados
        ' tree
        Dim origen As String = AppDomain.CurrentDomain.BaseDirectory
        ' Random temporary folder, so the installer runs beside only the certificate folders this
        ' case copies
        Dim carpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        File.Copy(Path.Combine(origen, "CertificateInstaller.exe"), Path.Combine(carpeta, "CertificateInstaller.exe"))
        Dim almacenes As New Dictionary(Of String, StoreName) From {
            {"Raiz", StoreName.Root}, {"Intermedios", StoreName.CertificateAuthority}, {"Otros", StoreName.AddressBook}}
        Dim esperados As New List(Of Tuple(Of StoreName, X509Certificate2))
        ' With "Otros", only Certificados/Otros is created, so the installer must cope with the
        ' other folders missing
        For Each tipo As String In tipos.Split(","c)
            Directory.CreateDirectory(Path.Combine(carpeta, "Certificados", tipo))
            For Each fichero As String In Directory.GetFiles(Path.Combine(origen, "Certificados", tipo))
                File.Copy(fichero, Path.Combine(carpeta, "Certificados", tipo, Path.GetFileName(fichero)))
                ' The expected certificate is read from the source file, paired with the store the
                ' dictionary gives for its folder
                esperados.Add(Tuple.Create(almacenes(tipo), New X509Certificate2(fichero)))
            Next
        Next
        Try
            ' The installer runs under mono; the quotes keep a temporary path with spaces as one
            ' argument
            Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(carpeta, "CertificateInstaller.exe") & """")
            inicio.UseShellExecute = False
            ' Mono setting for case-insensitive path lookup
            inicio.EnvironmentVariables("MONO_IOMAP") = "all"
            Using programa As Process = Process.Start(inicio)
                ' Waits up to 60000 ms; a timeout fails the test, since the installer must close
                ' by itself
                Assert.True(programa.WaitForExit(60000), "El instalador no se ha cerrado solo.")
            End Using
            For Each esperado In esperados
                ' Stores are checked for the current user
                Using almacen As New X509Store(esperado.Item1, StoreLocation.CurrentUser)
                    almacen.Open(OpenFlags.ReadOnly)
                    Assert.True(almacen.Certificates.Contains(esperado.Item2), esperado.Item2.Subject & " no está en " & esperado.Item1.ToString())
                End Using
            Next
        Finally
            ' Runs even after a failed assertion, taking the certificates back out of the user's
            ' stores and deleting the temporary copy, so later cases and runs start clean
            For Each esperado In esperados
                Using almacen As New X509Store(esperado.Item1, StoreLocation.CurrentUser)
                    almacen.Open(OpenFlags.ReadWrite)
                    almacen.Remove(esperado.Item2)
                End Using
            Next
            Directory.Delete(carpeta, True)
        End Try
    End Sub

End Class
