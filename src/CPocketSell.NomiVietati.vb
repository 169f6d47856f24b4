Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Partial Friend Class CPocketSell

    ''' <summary>
    ''' Returns True when a name cannot be used. The checks run in order: forbidden characters on
    ''' the raw string, then a leading digit, then reserved prefixes, then reserved whole words. The
    ''' last three run on the trimmed, lowercased name, so " Id " becomes "id" and is rejected.
    ''' </summary>
    Public Function IsNomeVietato(Stringa As String, Optional SuperUtente As Boolean = False) As Boolean
        If IsCaratteriVietati(Stringa) Then Return True ' Se è vietato il testo per via dei carati proibiti non serve andare avanti

        Stringa = Trim(Stringa)
        ' A name whose first character is a digit, such as "1prezzi", is rejected before any
        ' prefix or word test.
        If IsNumeric(Mid(Stringa, 1, 1)) Then Return True

        If LCase(Stringa) = "uta" Then Return True 'Le tabelle non possono chiamarsi UTA perchè è riservato

        ' Only ordinary callers get the prefix checks. With SuperUtente True, names such as
        ' "acc_x" or "thumb_x" are accepted.
        If SuperUtente = False Then
            If Mid(LCase(Stringa), 1, 6) = "gguid_" Then Return True 'I  campi non posso iniziare con questo testo che è riservato
            If LCase(Mid(Stringa, 1, 4)) = "acc_" Then Return True 'I  campi non posso iniziare con questo testo che è riservato


            ' The "so_" and "lo_" prefixes also need NT.SuperU to be False, so either super-user
            ' flag lifts them. Mid with a length beyond the string returns the whole string, so
            ' "so" alone does not match "so_".
            If Mid(LCase(Stringa), 1, 3) = "so_" And NT.SuperU = False Then Return True
            If Mid(LCase(Stringa), 1, 3) = "lo_" And NT.SuperU = False Then Return True
            If Mid(LCase(Stringa), 1, 4) = "dat_" Then Return True 'I  campi non possono iniziare con questo testo che è riservato
            If LCase(Mid(Stringa, 1, 4)) = "lat_" Then Return True 'I  campi non posso iniziare con questo testo che è riservato
            If LCase(Mid(Stringa, 1, 4)) = "lng_" Then Return True 'I  campi non posso iniziare con questo testo che è riservato


            If LCase(Mid(Stringa, 1, 6)) = "thumb_" Then Return True
            If LCase(Mid(Stringa, 1, 5)) = "file_" Then Return True
            If LCase(Mid(Stringa, 1, 2)) = "xx" Then Return True
        End If

        ' The whole-word checks apply to every caller, super user or not. Only exact matches
        ' count: "order" is rejected, but "orderdate" passes.
        If LCase(Stringa) = "ida" Then Return True
        If LCase(Stringa) = "id" Then Return True
        If LCase(Stringa) = "webid" Then Return True
        If LCase(Stringa) = "global" Then Return True
        If LCase(Stringa) = "nn" Then Return True
        If LCase(Stringa) = "cc" Then Return True
        If LCase(Stringa) = "dd" Then Return True
        If LCase(Stringa) = "qq" Then Return True
        If LCase(Stringa) = "dsc" Then Return True
        If LCase(Stringa) = "dsp" Then Return True
        If LCase(Stringa) = "dsq1" Then Return True
        If LCase(Stringa) = "dsq2" Then Return True
        If LCase(Stringa) = "ind" Then Return True
        If LCase(Stringa) = "indcolonna" Then Return True
        If LCase(Stringa) = "arc" Then Return True
        If LCase(Stringa) = "eli" Then Return True
        If LCase(Stringa) = "gguid" Then Return True
        If LCase(Stringa) = "tid" Then Return True
        If LCase(Stringa) = "gguidp" Then Return True

        If LCase(Stringa) = "ut" Then Return True
        If LCase(Stringa) = "select" Then Return True
        If LCase(Stringa) = "note" Then Return True
        If LCase(Stringa) = "gguid" Then Return True
        If LCase(Stringa) = "gguidp" Then Return True
        If LCase(Stringa) = "tid" Then Return True
        If LCase(Stringa) = "arc" Then Return True
        If LCase(Stringa) = "ind" Then Return True
        If LCase(Stringa) = "memo" Then Return True
        If LCase(Stringa) = "password" Then Return True

        If LCase(Stringa) = "from" Then Return True
        If LCase(Stringa) = "where" Then Return True
        If LCase(Stringa) = "join" Then Return True
        If LCase(Stringa) = "insert" Then Return True
        If LCase(Stringa) = "create" Then Return True
        If LCase(Stringa) = "table" Then Return True
        If LCase(Stringa) = "field" Then Return True

        If LCase(Stringa) = "desc" Then Return True
        If LCase(Stringa) = "order" Then Return True
        If LCase(Stringa) = "by" Then Return True
        If LCase(Stringa) = "descent" Then Return True

        If LCase(Stringa) = "right" Then Return True
        If LCase(Stringa) = "left" Then Return True
        If LCase(Stringa) = "key" Then Return True
        If LCase(Stringa) = "update" Then Return True
        If LCase(Stringa) = "unique" Then Return True
        If LCase(Stringa) = "fulltext" Then Return True
        If LCase(Stringa) = "index" Then Return True
        If LCase(Stringa) = "float" Then Return True
        If LCase(Stringa) = "double" Then Return True
        If LCase(Stringa) = "single" Then Return True

        If LCase(Stringa) = "memo" Then Return True
        If LCase(Stringa) = "text" Then Return True
        If LCase(Stringa) = "database" Then Return True
        If LCase(Stringa) = "right" Then Return True
        If LCase(Stringa) = "left" Then Return True
        If LCase(Stringa) = "trigger" Then Return True
        If LCase(Stringa) = "group" Then Return True
        If LCase(Stringa) = "parameters" Then Return True
        If LCase(Stringa) = "icon" Then Return True
        If LCase(Stringa) = "panel" Then Return True
        If LCase(Stringa) = "procedure" Then Return True
        If LCase(Stringa) = "file" Then Return True


        Return False
    End Function

    ''' <summary>
    ''' Splits a path at its last backslash and then splits the file name at its last dot. For
    ''' example, "C:\dati\foto.tar.jpg" gives folder "C:\dati\", full name "foto.tar.jpg", extension
    ''' "jpg" and bare name "foto.tar".
    ''' </summary>
    Public Function SmontaPercorso(NomeFile As String) As DatPercorsoFile
        ' Slots 1 to 4 hold the full name, folder, extension and bare name. Slot 0 is never used.
        Dim PercorsoFileMontato(4) As String


        Dim N As Integer
        N = Len(NomeFile)
        ' The scan runs right to left and treats only "\" as a separator. With no backslash, N
        ' ends at 0, so the folder is empty and the whole input becomes the file name.
        Do While N >= 1
            If Mid(NomeFile, N, 1) = "\" Then Exit Do
            N = N - 1
        Loop

        PercorsoFileMontato(1) = Mid(NomeFile, N + 1)
        PercorsoFileMontato(2) = Left(NomeFile, N)


        N = Len(PercorsoFileMontato(1))
        Do While N >= 1
            If Mid(PercorsoFileMontato(1), N, 1) = "." Then Exit Do
            N = N - 1
        Loop

        ' With no dot, N is 0, so the extension is empty and the bare name is the full name. A
        ' leading dot, as in ".config", stops N at 1, which gives extension "config" and an empty
        ' bare name.
        PercorsoFileMontato(3) = If(N > 0, Mid(PercorsoFileMontato(1), N + 1), "")

        If N > 0 Then
            PercorsoFileMontato(4) = Left(PercorsoFileMontato(1), N - 1)
        Else
            PercorsoFileMontato(4) = PercorsoFileMontato(1)
        End If


        Dim DatFileMontato As New DatPercorsoFile


        DatFileMontato.PercorsoCompleto = NomeFile
        DatFileMontato.EstensioneFile = PercorsoFileMontato(3)
        DatFileMontato.NomeFile = PercorsoFileMontato(4)
        DatFileMontato.PercorsoFile = PercorsoFileMontato(2)

        DatFileMontato.NomeFileCompleto = PercorsoFileMontato(1)

        Return DatFileMontato
    End Function

    Public Sub SvuotaTEMP()
        Try
            Dim TempsFile() As String

            ' The last character of PercorsoTemp is cut off before listing, so the path is
            ' expected to end with a separator. Only files directly in the folder are deleted, and
            ' subfolders stay. A file that fails to delete is logged and skipped, while a failure
            ' to list the folder is swallowed with no trace.
            TempsFile = Directory.GetFiles(Mid(PercorsoTemp, 1, Len(PercorsoTemp) - 1))
            For P As Integer = 0 To UBound(TempsFile)
                Try
                    File.Delete(TempsFile(P))
                Catch exFile As Exception
                    Debug.WriteLine(exFile.Message)
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub


    Public Sub SvuotaTEMPUPDATE()
        Try
            Dim TempsFile() As String

            ' Same procedure as SvuotaTEMP, applied to PercorsoTempUpdate, which must also end
            ' with a separator.
            TempsFile = Directory.GetFiles(Mid(PercorsoTempUpdate, 1, Len(PercorsoTempUpdate) - 1))
            For P As Integer = 0 To UBound(TempsFile)
                Try
                    File.Delete(TempsFile(P))
                Catch exFile As Exception
                    Debug.WriteLine(exFile.Message)
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Key used by CRIPTA and DECRIPTA whenever no Chiave is passed. Its UTF-8 bytes, like those of
    ''' any custom Chiave, must make a length TripleDES accepts, 16 or 24 bytes, or assigning
    ''' des.Key throws.
    ''' </summary>
    Private Const SKEY As String = "REPLACE_WITH_24CHAR_KEY!"

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of sIn with TripleDES in ECB mode and the provider's default
    ''' padding, and returns the result as Base64. Nothing or an empty string returns "" without
    ''' encrypting.
    ''' </summary>
    Public Function CRIPTA(sIn As String, Optional Chiave As String = "") As String
        If IsNothing(sIn) Then Return ""
        If sIn = "" Then Return ""


        Dim des As New TripleDESCryptoServiceProvider()
        Dim CKey As String = ""

        ' An empty Chiave falls back to SKEY, so a value encrypted with a custom key must be
        ' decrypted with that same key.
        If Chiave <> "" Then
            CKey = Chiave
        Else
            CKey = SKEY
        End If

        ' This is outside any Try, so a key of the wrong length throws to the caller rather than
        ' returning "".
        des.Key = Encoding.UTF8.GetBytes(CKey)
        des.Mode = CipherMode.ECB

        Dim encrypt As ICryptoTransform = des.CreateEncryptor()
        Dim buffer As Byte() = Encoding.UTF8.GetBytes(sIn)

        Return Convert.ToBase64String(encrypt.TransformFinalBlock(buffer, 0, buffer.Length))
    End Function

    ''' <summary>
    ''' Reverses CRIPTA by decoding Base64, decrypting with the same key and mode, and decoding the
    ''' bytes as UTF-8. Bad Base64, a wrong key or bad padding all return "", the same as empty
    ''' input, so the caller cannot tell a failure from an empty value.
    ''' </summary>
    Public Function DECRIPTA(sOut As String, Optional Chiave As String = "") As String
        If IsNothing(sOut) Then Return ""
        If sOut = "" Then Return ""

        Dim des As New TripleDESCryptoServiceProvider()

        Dim CKey As String = ""

        If Chiave <> "" Then
            CKey = Chiave
        Else
            CKey = SKEY
        End If

        ' As in CRIPTA, the key is set before the Try, so an invalid key length raises an
        ' exception here rather than returning "".
        des.Key = Encoding.UTF8.GetBytes(CKey)
        des.Mode = CipherMode.ECB

        Dim DeCritta5 As String = ""
        Try

            Dim decrypt As ICryptoTransform = des.CreateDecryptor()
            Dim buffer As Byte() = Convert.FromBase64String(sOut)
            DeCritta5 = Encoding.UTF8.GetString(decrypt.TransformFinalBlock(buffer, 0, buffer.Length))
        Catch ex As Exception
            Return ""

        End Try

        Return DeCritta5

    End Function

End Class
