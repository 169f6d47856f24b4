' Stand-in for Mono's vbnc compiler command: compiles the sources VBCodeProvider hands it with Roslyn.
Imports System.Globalization
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

''' <summary>
''' Takes Mono's VBCodeProvider arguments (/quiet /target:library /out:x.dll /r:ref ... /t:library x.vb) and prints
''' each diagnostic as "file (line,column) : Error BCnnnnn: message", the shape VBCodeProvider reads back.
''' </summary>
Module Programma

    ''' <summary>The one name of every compiled script: Zenrerex.exe grants it its Friend types (InternalsVisibleTo).</summary>
    Const NomeAssembly As String = "ZenrerexScript"

    ''' <summary>The Mono framework folder (mscorlib's), where bare reference names are found.</summary>
    ReadOnly CartellaFramework As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)

    Function Main(Argomenti As String()) As Integer
        Dim Uscita As String = ""
        Dim Tipo As OutputKind = OutputKind.DynamicallyLinkedLibrary
        Dim Riferimenti As New List(Of String) From {"mscorlib.dll"}
        Dim Sorgenti As New List(Of String)
        For Each A As String In Argomenti
            Dim Pos As Integer = A.IndexOf(":"c)
            Dim Valore As String = If(Pos > 0, A.Substring(Pos + 1), "")
            Select Case If(Pos > 0, A.Substring(0, Pos), A).ToLowerInvariant
                Case "/quiet", "/nologo"
                Case "/out"
                    Uscita = Valore
                Case "/t", "/target"
                    Tipo = If(Valore = "exe", OutputKind.ConsoleApplication, If(Valore = "winexe", OutputKind.WindowsApplication, OutputKind.DynamicallyLinkedLibrary))
                Case "/r", "/reference"
                    Riferimenti.Add(Valore)
                Case Else
                    Sorgenti.Add(A)
            End Select
        Next

        Dim Errori As Boolean = False
        Dim Metadati As New List(Of MetadataReference)
        For Each R As String In Riferimenti
            Dim Trovato As String = TrovaFile(R)
            If Trovato Is Nothing Then
                Console.WriteLine("vbnc (0,0) : Error BC2017: could not find library '{0}'", R)
                Errori = True
            Else
                Metadati.Add(MetadataReference.CreateFromFile(Trovato))
            End If
        Next
        If Errori Then Return 1

        Dim Alberi = Sorgenti.Select(Function(S) VisualBasicSyntaxTree.ParseText(File.ReadAllText(S), path:=S))
        Dim Opzioni As New VisualBasicCompilationOptions(Tipo, optionStrict:=OptionStrict.Off, optionInfer:=True, optionExplicit:=True)
        Dim Compilazione = VisualBasicCompilation.Create(NomeAssembly, Alberi, Metadati, Opzioni)
        Using Flusso As New MemoryStream
            Dim Esito = Compilazione.Emit(Flusso)
            For Each D As Diagnostic In Esito.Diagnostics.Where(Function(X) X.Severity >= DiagnosticSeverity.Warning)
                Dim Posizione = D.Location.GetLineSpan.StartLinePosition
                Console.WriteLine("{0} ({1},{2}) : {3} {4}: {5}", D.Location.GetLineSpan.Path, If(D.Location.IsInSource, Posizione.Line + 1, 0),
                                  If(D.Location.IsInSource, Posizione.Character + 1, 0), If(D.Severity = DiagnosticSeverity.Error, "Error", "Warning"),
                                  D.Id, D.GetMessage(CultureInfo.InvariantCulture))
            Next
            If Not Esito.Success Then Return 1
            File.WriteAllBytes(Uscita, Flusso.ToArray)
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' A reference by path (backslashes read as "/") or, for a bare name, in the framework folder and its Facades;
    ''' the file name matched without regard to case, as vbnc does. Nothing when there is none.
    ''' </summary>
    Function TrovaFile(Riferimento As String) As String
        Dim Percorso As String = Riferimento.Replace("\"c, Path.DirectorySeparatorChar)
        Dim Cartella As String = Path.GetDirectoryName(Percorso)
        Dim Cartelle As String() = If(Cartella = "", {CartellaFramework, Path.Combine(CartellaFramework, "Facades")}, {Cartella})
        For Each C As String In Cartelle.Where(Function(X) Directory.Exists(X))
            For Each F As String In Directory.GetFiles(C)
                If String.Equals(Path.GetFileName(F), Path.GetFileName(Percorso), StringComparison.OrdinalIgnoreCase) Then Return F
            Next
        Next
        Return Nothing
    End Function

End Module
