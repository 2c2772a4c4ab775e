Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization

Module Utilitarios

    ''' <summary>
    ''' Shared buffer: LogStatusSync appends lines to it, GuardarLog writes it out and empties it,
    ''' and GuardarLogFact empties it without writing it.
    ''' </summary>
    Public ErrorLog As String

    ''' <summary>
    ''' Each non-empty string is added as its own line ending in CRLF. Empty strings are skipped, so
    ''' they never produce blank lines.
    ''' </summary>
    Public Sub LogStatusSync(ByRef Cadena_F As String)

        If Cadena_F <> "" Then
            ErrorLog = ErrorLog + Cadena_F + vbCrLf
        End If

    End Sub

    ''' <summary>
    ''' Does nothing while the buffer is empty. Otherwise the file name is NumeroD_F followed by a
    ''' suffix chosen by the code, so "123" with code 2 gives "123_ErrorFact.txt". Any code other
    ''' than 0 to 3 falls back to "_LogFact.txt".
    ''' </summary>
    Public Sub GuardarLog(ByRef NumeroD_F As String, Tip_Sync_0_Stat_1_Error_2_Envio_3 As Integer)
        Dim NombreArchLog As String
        Dim DirectorioLog As String
        'Guardar archivo log y gestionar mantenimiento archivos log
        If ErrorLog <> "" Then
            NombreArchLog = "_LogFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 0 Then NombreArchLog = "_SyncrFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 1 Then NombreArchLog = "_StatuFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 2 Then NombreArchLog = "_ErrorFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 3 Then NombreArchLog = "_EnvioFact.txt"
            DirectorioLog = Path.Combine(My.Application.Info.DirectoryPath, "LogFact") & Path.DirectorySeparatorChar
            ' CreateDirectory does not fail when the folder already exists, so this can run on
            ' every call.
            My.Computer.FileSystem.CreateDirectory(DirectorioLog)

            Dim NombreArchLogCompleto As String = NumeroD_F & NombreArchLog
            Dim PathLogCompleto As String = DirectorioLog & NombreArchLogCompleto

            Dim Escritor As StreamWriter

            ' This constructor overwrites an existing file with the same name. Only the latest
            ' buffer for that document and type is kept.
            Escritor = New StreamWriter(PathLogCompleto)
            Escritor.Write(ErrorLog)
            Escritor.Flush()
            Escritor.Close()
            ' The buffer is reset only after a successful write, so an exception while writing
            ' leaves the text pending for the next call.
            ErrorLog = ""

            MantenimientoArchivos()

        End If

    End Sub

    ''' <summary>
    ''' Writes the text passed in rather than the buffer and adds codes 4 and 5. Code 4 has no
    ''' leading underscore, so "123" gives "123ErrorLic.txt".
    ''' </summary>
    Public Sub GuardarLogFact(ByRef Cadena_F As String, NumeroD_F As String, Tip_Sync_0_Stat_1_Error_2_Envio_3 As Integer)
        Dim NombreArchLog As String
        Dim DirectorioLog As String
        'Guardar archivo log y gestionar mantenimiento archivos log
        If Cadena_F <> "" Then
            NombreArchLog = "_LogFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 0 Then NombreArchLog = "_SyncrFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 1 Then NombreArchLog = "_StatuFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 2 Then NombreArchLog = "_ErrorFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 3 Then NombreArchLog = "_EnvioFact.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 4 Then NombreArchLog = "ErrorLic.txt"
            If Tip_Sync_0_Stat_1_Error_2_Envio_3 = 5 Then NombreArchLog = "_ErrorModStat.txt"
            DirectorioLog = Path.Combine(My.Application.Info.DirectoryPath, "LogFact") & Path.DirectorySeparatorChar
            My.Computer.FileSystem.CreateDirectory(DirectorioLog)

            Dim NombreArchLogCompleto As String = NumeroD_F & NombreArchLog
            Dim PathLogCompleto As String = DirectorioLog & NombreArchLogCompleto

            Dim Escritor As StreamWriter

            Escritor = New StreamWriter(PathLogCompleto)
            Escritor.Write(Cadena_F)
            Escritor.Flush()
            Escritor.Close()
            ' Clears the shared buffer even though it was not written here. Any lines queued by
            ' LogStatusSync are lost.
            ErrorLog = ""

            MantenimientoArchivos()

        End If
    End Sub


    ''' <summary>
    ''' Runs after every log write and deletes old log files in the top level of the LogFact folder.
    ''' </summary>
    Public Sub MantenimientoArchivos()
        Dim DirectorioLog As String
        Dim Diahoy As Date = Now
        DirectorioLog = Path.Combine(My.Application.Info.DirectoryPath, "LogFact") & Path.DirectorySeparatorChar
        'eliminar archivos log con más días de los suministrados en Conf_DLOG
        For Each filea As String In My.Computer.FileSystem.GetFiles(DirectorioLog, FileIO.SearchOption.SearchTopLevelOnly)
            Dim FInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(filea)
            Dim FechMod As Date = FInfo.LastWriteTime
            ' DateDiff by day counts calendar-day boundaries, so a file written late yesterday
            ' already counts as 1 day.
            Dim DiasTransc As Integer = DateDiff(DateInterval.Day, FechMod, Diahoy)
            If DiasTransc >= Conf_DLOG Then
                ' Like is matched against the full path. Only paths containing "Fact_" or
                ' "ErrorLic_" and also ".txt" are deleted.
                If (filea Like "*Fact_*" Or filea Like "*ErrorLic_*") And filea Like "*.txt*" Then
                    System.IO.File.Delete(filea)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Keeps each character that IsNumeric accepts on its own, so "(55) 12-34" gives "551234".
    ''' Empty input returns "".
    ''' </summary>
    Public Function SoloNumeros(Cad_F As String) As String
        Dim Simbolo As String
        Dim Igual As Boolean
        Dim TamCad As Integer
        Dim Cadena As String

        TamCad = Len(Cad_F)

        SoloNumeros = ""
        Cadena = ""

        For i As Integer = 1 To TamCad
            Simbolo = Mid(Cad_F, i, 1)
            Igual = IsNumeric(Simbolo)
            If Igual = True Then
                Cadena = Cadena & Simbolo
            End If
        Next i
        SoloNumeros = Cadena
    End Function

    ''' <summary>
    ''' Base64-decodes the input and decrypts it with TripleDES using the fixed key and IV. The
    ''' bytes are then read as UTF-8. Any failure, such as bad Base64 or bad padding, returns
    ''' Nothing instead of throwing.
    ''' </summary>
    Public Function Desencriptar(ByVal Input As String) As String

        Dim BTripleDes As TripleDESCryptoServiceProvider
        Try
            ' The IV is the ASCII bytes of an 8-character string, which matches the 8-byte
            ' TripleDES block size.
            Dim Salt As Byte() = Encoding.ASCII.GetBytes("IV8BYTES")
            Dim MiKey As Byte() = System.Convert.FromBase64String("4c3wOex2kkD+WaZynqaO/r+pVyRiLY9O")

            Dim BInput As Byte() = System.Convert.FromBase64String(Input)
            BTripleDes = New TripleDESCryptoServiceProvider()

            BTripleDes.Key = MiKey
            BTripleDes.IV = Salt

            ' The provider keeps its default CBC mode and PKCS7 padding, so the encrypting side
            ' must use the same settings.
            Return UTF8.GetString(BTripleDes.CreateDecryptor().TransformFinalBlock(BInput, 0, BInput.Length))
        Catch
            Return Nothing
        End Try

    End Function

End Module
