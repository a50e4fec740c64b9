' On load, copies every file from three subfolders of Certificados beside the executable into
' current-user certificate stores, then closes the form. Load calls instalarCertificados once per
' folder, in the fixed order Raiz, Intermedios, Otros, and the folder name picks the store.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates

Public Class frmVerifCerti

    Private Sub frmVerifCerti_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtCertificados.Text = My.Application.Info.DirectoryPath & "\Certificados\encode.cer"
        instalarCertificados("Raiz")
        instalarCertificados("Intermedios")
        instalarCertificados("Otros")
        ' The form closes as soon as the three installs finish, so the only thing the user sees is
        ' any error message.
        Me.Close()
    End Sub

    Private Sub instalarCertificados(ByVal tipo As String)

        Dim carpeta As String = My.Application.Info.DirectoryPath & "\Certificados\" & tipo & "\"
        ' A missing folder is skipped without a message.
        If Not Directory.Exists(carpeta) Then Exit Sub
        ' Every file is taken regardless of extension, so a file that is not a certificate fails
        ' to load and shows the error message.
        Dim certificados() As String = Directory.GetFiles(carpeta)

        For i As Integer = 0 To certificados.Count - 1
            Dim cert As X509Certificate2
            Dim certStore As X509Store

            ' Raiz goes to Root, Intermedios to CertificateAuthority and Otros to AddressBook.
            Select Case tipo
                Case "Intermedios"
                    certStore = New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
                Case "Raiz"
                    certStore = New X509Store(StoreName.Root, StoreLocation.CurrentUser)
                Case "Otros"
                    certStore = New X509Store(StoreName.AddressBook, StoreLocation.CurrentUser)
            End Select

            ' Each file gets its own store open and close, so a file that fails to load or add shows
            ' the message and the loop goes on to the next file.
            Try
                cert = New X509Certificate2(certificados(i))
                certStore.Open(OpenFlags.ReadWrite)
                certStore.Add(cert)
            Catch ex As Exception
                MsgBox("No se ha podido instalar el certificado.", MsgBoxStyle.Critical)
            Finally
                certStore.Close()
            End Try
        Next

    End Sub

End Class
