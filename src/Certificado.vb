Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Public Class Certificado
    Private Property SerialNumber As String
    Private Property PIN As String
    Public Property TpAmb As Int16
    Public Property TpInsc As String
    Public Property NrInsc As String
    Public Property Cert As X509Certificate2
    Public Property Key As RSACryptoServiceProvider
    ''' <summary>
    ''' Picks the certificate matching SerialNumber, then reads its key with PIN, so both fields
    ''' must be set before this runs; the constructors set them first.
    ''' </summary>
    Private Sub CarregaCertificado()
        Cert = Assinatura.EscolherCertificado(SerialNumber)
        Key = Assinatura.LerDispositivo(Cert, PIN)
        ' The registration number is derived from the certificate only when none is stored. For
        ' example, a first subject part "CN=X:12345678000199" yields 14 digits, giving TpInsc "1".
        ' An 11-digit number gives "2".
        If String.IsNullOrWhiteSpace(NrInsc) AndAlso Cert IsNot Nothing Then
            ' Only the first comma-separated part of the subject name is used, and the text after
            ' its first colon is reduced by Biblioteca.SoNro.
            Dim Aux As String() = Split(Cert.SubjectName.Name.Split(",")(0), ":")
            If Aux.Length > 1 Then
                Dim NrIns As String = Biblioteca.SoNro(Aux(1))
                If NrIns.Length > 11 Then
                    TpInsc = 1
                Else
                    TpInsc = 2
                End If
                NrInsc = NrIns
            End If
        End If
    End Sub
    Public Sub New()
        Try
            ' Each setting is one row of esocial_parametros keyed by parametro.
            SerialNumber = CStr(Database.vDados("valor", "esocial.esocial_parametros", "parametro = 'Certificado'"))
            PIN = CStr(Database.vDados("valor", "esocial.esocial_parametros", "parametro = 'CertificadoSenha'"))
            ' CShort throws when the stored value is not numeric, which sends control to the
            ' handler below.
            TpAmb = CShort(Database.vDados("valor", "esocial.esocial_parametros", "parametro = 'tpAmb'"))
            TpInsc = CStr(Database.vDados("valor", "esocial.esocial_parametros", "parametro = 'ideTransmissor_tpInsc'"))
            NrInsc = CStr(Database.vDados("valor", "esocial.esocial_parametros", "parametro = 'ideTransmissor_nrInsc'"))
            CarregaCertificado()
        Catch ex As Exception
            ' Any failure clears Cert and Key and shows the message, but the object is still
            ' constructed, so callers must check Cert for Nothing; settings read before the
            ' failure keep their values.
            Cert = Nothing
            Key = Nothing
            MessageBox.Show(ex.Message, "e-Social", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The parameters are untyped; a blank _NrInsc lets CarregaCertificado derive TpInsc and NrInsc
    ''' from the certificate.
    ''' </summary>
    Public Sub New(_SerialNumber, _TipoAmbiente, _TpInsc, _NrInsc)
        Try
            SerialNumber = CStr(_SerialNumber)
            PIN = ""
            TpAmb = CShort(_TipoAmbiente)
            TpInsc = _TpInsc
            NrInsc = _NrInsc
            CarregaCertificado()
        Catch ex As Exception
            Cert = Nothing
            Key = Nothing
            ' Same handling as the other constructor: the error is reported and Cert and Key stay
            ' Nothing.
            MessageBox.Show(ex.Message, "e-Social", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
