' Appends an entry to a daily log file only when the IndLogEnviaArchivo setting is "S". Each entry
' holds the current time and one line per pipe-separated field-value pair, and any failure is
' silently dropped.
Imports System.Configuration
Imports System.IO
Public Class Log

    Public Function MarcaLog(ByVal Campos As String, ByVal Valores As String)
        Dim Idx As Integer
        If ConfigurationSettings.AppSettings.Get("IndLogEnviaArchivo") = "S" Then
            Dim Archivo As StreamWriter
            Try
                Dim Archivolog As String = ConfigurationSettings.AppSettings.Get("ArchivoEnvioArchivolog")

                ' Drops the last four characters of the configured path, adds the date as yyyyMMdd
                ' and re-adds the extension, so "envio.txt" becomes "envioyyyyMMdd.txt". The file
                ' is opened in append mode.
                Archivo = New StreamWriter(Archivolog.Remove(Archivolog.Length - 4, 4) & Format(Now(), "yyyyMMdd") & Path.GetExtension(Archivolog), True)
                Try
                    Archivo.WriteLine("-----------------------------------------------------------------------------------------")
                    Archivo.WriteLine("Fecha Hora  :   " & Now.ToString)
                    For Idx = 0 To Campos.Split("|").Length - 1
                        ' Pairs field i with value i. If there are fewer values than fields, the
                        ' inner Catch stops the loop, and the file is still closed below.
                        Archivo.WriteLine(Campos.Split("|")(Idx) & "    :   " & Valores.Split("|")(Idx))
                    Next
                    Archivo.WriteLine("-----------------------------------------------------------------------------------------")
                Catch
                End Try
                Archivo.Close()
            Catch ex As Exception
            End Try
        End If
    End Function

End Class
