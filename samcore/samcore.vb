Imports System.Security.Cryptography
Imports System.Text

Public Interface ICriptografia
    Function f_str_encriptar(p_str_texto As String, p_str_llave As String) As String
    Function f_str_decriptar(p_str_texto As String, p_str_llave As String) As String
End Interface

Public Class FabricaCriptografia
    ''' <summary>
    ''' Each call returns a new CriptografiaAes.
    ''' </summary>
    Public Shared Function f_obj_obtenerCriptografia() As ICriptografia
        Return New CriptografiaAes
    End Function
End Class

' AES: Base64 of a random IV and the cipher; the key "" takes samcore's own.
Public Class CriptografiaAes
    Implements ICriptografia

    Private Shared Function f_obj_aes(p_str_llave As String) As Aes
        Dim t_obj_aes As Aes = Aes.Create()
        ' SHA-256 always yields 32 bytes, so any key text gives an AES-256 key; Aes.Create also
        ' makes a fresh random IV on every call.
        t_obj_aes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(If(p_str_llave = "", "samcore", p_str_llave)))
        Return t_obj_aes
    End Function

    Public Function f_str_encriptar(p_str_texto As String, p_str_llave As String) As String Implements ICriptografia.f_str_encriptar
        Dim t_obj_aes = f_obj_aes(p_str_llave)
        Dim t_byt_texto = Encoding.UTF8.GetBytes(p_str_texto)
        ' The output is the 16-byte IV followed by the ciphertext; an 8-byte text pads to one
        ' 16-byte block, giving 32 bytes, which is 44 Base64 characters.
        Return Convert.ToBase64String(t_obj_aes.IV.Concat(t_obj_aes.CreateEncryptor().TransformFinalBlock(t_byt_texto, 0, t_byt_texto.Length)).ToArray())
    End Function

    Public Function f_str_decriptar(p_str_texto As String, p_str_llave As String) As String Implements ICriptografia.f_str_decriptar
        Dim t_obj_aes = f_obj_aes(p_str_llave)
        ' Non-Base64 text throws FormatException and Nothing throws ArgumentNullException; a wrong
        ' key usually fails on padding with a CryptographicException.
        Dim t_byt_datos = Convert.FromBase64String(p_str_texto)
        t_obj_aes.IV = t_byt_datos.Take(16).ToArray()
        Return Encoding.UTF8.GetString(t_obj_aes.CreateDecryptor().TransformFinalBlock(t_byt_datos, 16, t_byt_datos.Length - 16))
    End Function
End Class

Public Class Aplicacion
    Public Shared Function f_str_textoRecurso(p_str_archivo As String, p_str_llave As String) As String
        ' Looks up resources named "samcore." plus the file in this assembly; a missing key gives
        ' Nothing.
        Return New Resources.ResourceManager("samcore." & p_str_archivo, GetType(Aplicacion).Assembly).GetString(p_str_llave)
    End Function
End Class
