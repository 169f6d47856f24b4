' Keeps the main form's open tabs in step with changes to data tables. The two functions walk
' every page in ContenitoreTAB, inspect its first control and act by its type. Views and web views
' are refreshed, registry pages get grid columns added or removed or their data reloaded, and
' dashboards and section controls are refreshed. Each function resets the ByRef errore on entry
' and fills it with a code and the exception message if anything throws. A separate routine
' refreshes the notifications container.
Imports Microsoft.VisualBasic.FileIO
Imports Zenrerex.My.Resources
Imports FileIO = Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraReports.Parameters
Imports Microsoft.Web.WebView2.Core
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Zenrerex.CFA
Imports DevExpress.XtraCharts
Imports Zenrerex.CAllarmi
Imports Zenrerex.CNotifiche

Partial Friend Class FMain
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Views and web views are refreshed along the way. The first registry page whose module table
    ''' matches ends the whole function: after removing the column, on finding the column already
    ''' present, or after adding it. The match is case-sensitive here. It returns False only if the
    ''' column cannot be built or an exception occurs.
    ''' </summary>
    Public Function AggiornaColonne(NomeTabella As String, NomeCampo As String, Elimina As Boolean, ByRef errore As CPocketSell.CErrore) As Boolean
    errore.Reset()
    Try
      'Rinfreso della TAB di tutte le anagrafiche 
      For Each tb As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
        If tb.Controls.Count > 0 AndAlso TypeOf tb.Controls(0) Is IPagina Then
          Dim p As IPagina = tb.Controls(0)
          If TypeOf p Is CVista Then
            Dim V As CVista = p
            If V.ElencoTabelle.Contains(NomeTabella) Then
              V.Aggiorna(NomeTabella)
            End If
          End If
          If TypeOf p Is CWebView Then
            Dim V As CWebView = p
            V.Aggiorna(NomeTabella)
          End If
            If p.VoceMenu.Modulo.NomeTabella = NomeTabella AndAlso TypeOf p Is CAnagrafica Then
              Dim x As CAnagrafica = p

              If Elimina Then
                    ' Returning right after Remove stops the For Each before it would continue
                    ' over the collection it just changed.
                    For Each col As DevExpress.XtraGrid.Columns.GridColumn In x.Tabella.VistaGriglia.Columns
                      If TypeOf col.Tag Is CDati.CCampo Then
                        If CType(col.Tag, CDati.CCampo).NomeCampo = NomeCampo Then
                          x.Tabella.VistaGriglia.Columns.Remove(col)
                          Return True
                        End If
                      End If
                      If TypeOf col.Tag Is CDati.CCampoControllo Then
                        If CType(col.Tag, CDati.CCampoControllo).NomeCampo = NomeCampo Then
                          x.Tabella.VistaGriglia.Columns.Remove(col)
                          Return True
                        End If
                      End If
                    Next
              Else
                Dim esiste As Boolean = False
                ' A column counts as present when its Tag holds a CCampo or CCampoControllo with
                ' this field name.
                For Each col As DevExpress.XtraGrid.Columns.GridColumn In x.Tabella.VistaGriglia.Columns
                  If TypeOf col.Tag Is CDati.CCampo Then
                    If CType(col.Tag, CDati.CCampo).NomeCampo = NomeCampo Then
                      Return True
                    End If
                  End If
                  If TypeOf col.Tag Is CDati.CCampoControllo Then
                    If CType(col.Tag, CDati.CCampoControllo).NomeCampo = NomeCampo Then
                      Return True
                    End If
                  End If
                Next
                If Not esiste Then
                  ' The field definition comes from DB, and its Editabile flag is passed through
                  ' NT.NPER when the grid column is built.
                  Dim cp As CDati.CCampo = DB.CreaCCampo(NT.Sistema, NomeTabella, NomeCampo)
                  Dim C As DevExpress.XtraGrid.Columns.GridColumn = DB.AggiungiColonnaGriglia(NT.Sistema, x.Tabella.VistaGriglia, x.Tabella, cp, NT.NPER(cp.Editabile), errore, False)
                  If IsNothing(C) Then Return False
                  C.OptionsColumn.FixedWidth = True
                End If
              End If
            End If
        End If
      Next

    Catch ex As Exception
      ' E106 marks any exception during the column update.
      errore.CodiceErrore = "E106"
      errore.MessaggioErrore = ex.Message
      Return False
    End Try
    Return True
  End Function
    Public Function ForzaAggiornaAnagrafica(NomeTabella As String, ByRef errore As CPocketSell.CErrore) As Boolean
    errore.Reset()
    Try
      Dim Aggiorna As Boolean = False
      For Each tb As DevExpress.XtraTab.XtraTabPage In ContenitoreTAB.TabPages
        If tb.Controls.Count > 0 Then
          If TypeOf tb.Controls(0) Is IPagina Then
            Dim p As IPagina = tb.Controls(0)
            If TypeOf p Is CWebView Then
              Dim V As CWebView = p
              ' The table name is matched without regard to case, and the module GGUID exactly, so
              ' callers may pass either.
              If LCase(V.VoceMenu.Modulo.NomeTabella) = LCase(NomeTabella) Or V.VoceMenu.Modulo.GGUIDModulo = NomeTabella Then
                V.Aggiorna(NomeTabella)
              End If
            End If
            If TypeOf p Is CVista Then
              Dim V As CVista = p
              If V.ElencoTabelle.Contains(LCase(NomeTabella)) Then
                V.Aggiorna(LCase(NomeTabella))
              End If
            End If
            If TypeOf p Is CAnagrafica Then
              Aggiorna = False
              If LCase(p.VoceMenu.Modulo.NomeTabella) = LCase(NomeTabella) Or p.VoceMenu.Modulo.GGUIDModulo = NomeTabella Then
                Aggiorna = True
              End If
              ' An empty table name makes every registry page reload.
              If NomeTabella = "" Then
                Aggiorna = True
              End If
              If Aggiorna Then
                CType(p, CAnagrafica).CTabella1.TabellaDB = CType(p, CAnagrafica).CTabella1.TabellaDB
                ' A failed reload returns at once, so tabs after this one are not refreshed.
                If Not p.CaricaDati(p.VoceMenu.StringaSQL, errore) Then
                  Return False
                End If
              End If
            End If
            If TypeOf p Is CDashBoard Then
              Dim D As CDashBoard = p
              D.AggiornaDati(LCase(NomeTabella))
            End If
          Else
            ' Pages that do not host an IPagina may carry an ISectionE in their first control's
            ' Tag. It refreshes when its table name is empty or matches the name or GGUID. Its
            ' errors go to a local CError rather than to errore.
            If Not IsNothing(tb.Controls(0).Tag) Then
              If TypeOf tb.Controls(0).Tag Is ISectionE Then
                Dim v As ISectionE = tb.Controls(0).Tag
                If v.TableName = "" Or v.TableName = NomeTabella Or v.GGUID = NomeTabella Then
                  Dim Err As New CZenrerex.CError
                  v.Refresh(Err)
                End If
              End If
            End If
          End If
        End If
      Next
    Catch ex As Exception
      errore.CodiceErrore = "E265"
      errore.MessaggioErrore = ex.Message
      Return False
    End Try
    Return True
  End Function

    Public Sub AggiornaNotifiche()

        ' The refresh is skipped while the container does not exist. A failed refresh shows its
        ' message to the user.
        If Not IsNothing(ContenitoreNotifiche) Then
            If Not ContenitoreNotifiche.Aggiorna(Errore) Then VisualizzaErrore(Errore.MessaggioErrore)
        End If

    End Sub
End Class
