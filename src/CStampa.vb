Friend Class CStampa
    ''' <summary>
    ''' Builds the print DatiStampa (the gguid of a so_prints row, as DB.ElencoStampe lists them) of
    ''' the card Dettaglio into a new text control. The layout is kept in the row's param as JSON
    ''' whose "body" is a document in the control's internal Unicode format, Base64, with the text
    ''' fields named as in the mail templates ({"NC": column, "TC": field type, "MS": mask}). A
    ''' field takes its value from Valori when that holds its column, else from the card. Fields
    ''' whose name starts with "&lt;" stay. Returns Nothing and fills errore on failure.
    ''' </summary>
    Public Function Stampa(Sistema As CSistema, DatiStampa As Object, Dettaglio As IDettaglio, Valori As Dictionary(Of String, Object), Unisci As Boolean, ByRef errore As CPocketSell.CErrore, Visualizza As Boolean) As TXTextControl.TextControl
        errore.Reset()
        Try
            Dim T As DataTable = Sistema.Tabella("SELECT * FROM so_prints WHERE gguid=? AND eli=0", CStr(DatiStampa))
            If IsNothing(T) OrElse T.Rows.Count = 0 Then
                errore.CodiceErrore = "E350"
                errore.MessaggioErrore = MMain.NT.TR("ERRORREADDATA")
                Return Nothing
            End If
            Dim Param As Dictionary(Of String, Object) = MMain.NT.ConvertiInDizionario(MMain.DB.ControllaNull(T.Columns("param"), T.Rows(0)("param")))
            If IsNothing(Param) OrElse Not Param.ContainsKey("body") Then
                errore.CodiceErrore = "E350"
                errore.MessaggioErrore = MMain.NT.TR("ERRORREADDATA")
                Return Nothing
            End If

            Dim Testo As New TXTextControl.TextControl
            Testo.Load(Convert.FromBase64String(CStr(Param("body"))), TXTextControl.BinaryStreamType.InternalUnicodeFormat)

            For c As Integer = 0 To Testo.TextFields.Count - 1
                Dim tf As TXTextControl.TextField = Testo.TextFields(c)
                If Mid(tf.Name, 1, 1) = "<" Then Continue For
                Dim Nome As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(tf.Name)
                Dim NC As String = Nome("NC").ToString
                Dim TC As CDati.TipoCampo = CType(Nome("TC"), CDati.TipoCampo)
                Dim MS As String = Nome("MS").ToString
                Dim Valore As Object = Nothing
                If Not IsNothing(Valori) AndAlso Valori.ContainsKey(NC) Then
                    Valore = Valori(NC)
                ElseIf Dettaglio.ElencoCampi.ContainsKey(NC) Then
                    Valore = Dettaglio.ElencoCampi(NC)(False)
                End If
                tf.Text = MMain.NT.FormattaCampoStampa(TC, Valore, MS)
                tf.Name = ""
            Next

            ' Removing a field shifts the collection, so the scan restarts after each removal.
            Dim Cerca As Boolean = True
            While Cerca
                Cerca = False
                For c As Integer = 0 To Testo.TextFields.Count - 1
                    Dim tf As TXTextControl.TextField = Testo.TextFields(c)
                    If Mid(tf.Name, 1, 1) <> "<" Then
                        Testo.TextFields.Remove(tf, True)
                        Cerca = True
                        Exit For
                    End If
                Next
            End While
            Return Testo
        Catch ex As Exception
            errore.CodiceErrore = "E350"
            errore.MessaggioErrore = ex.Message
            Return Nothing
        End Try
    End Function
End Class
