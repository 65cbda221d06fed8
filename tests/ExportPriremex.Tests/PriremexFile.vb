' The library keeps its staging tables in shared fields, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: builds a file in the layout the library reads (signature 23 33 20, big-endian
''' 4-byte words, length-prefixed texts whose bytes are XOR FF, amounts as big-endian doubles).
''' </summary>
Public Class PriremexFile
    Public Const Absent As Long = &HFFFF8000L
    Private ReadOnly contenu As New List(Of Byte)

    ''' <summary>The signature and the header blocks every export file starts with.</summary>
    Public Shared Function WithHeader() As PriremexFile
        Return New PriremexFile().Raw(&H23, &H33, &H20).XorText("EXPORT").Word(&HC1).Raw(New Byte(11) {}).XorText("Rubrique").XorText("Coffre")
    End Function

    Public Function Raw(ParamArray octets As Byte()) As PriremexFile
        contenu.AddRange(octets)
        Return Me
    End Function

    Public Function Word(valeur As Long) As PriremexFile
        Return Raw(CByte((valeur >> 24) And &HFF), CByte((valeur >> 16) And &HFF), CByte((valeur >> 8) And &HFF), CByte(valeur And &HFF))
    End Function

    Public Function Words(ParamArray valeurs As Long()) As PriremexFile
        For Each v In valeurs
            Word(v)
        Next
        Return Me
    End Function

    Public Function Text(texte As String) As PriremexFile
        Word(texte.Length)
        Return Raw(Global.System.Text.Encoding.ASCII.GetBytes(texte))
    End Function

    Public Function XorText(texte As String) As PriremexFile
        Word(texte.Length)
        Return Raw(Global.System.Text.Encoding.ASCII.GetBytes(texte).Select(Function(b) CByte(b Xor &HFF)).ToArray())
    End Function

    Public Function Amount(valeur As Double) As PriremexFile
        Return Raw(BitConverter.GetBytes(BitConverter.DoubleToInt64Bits(valeur)).Reverse().ToArray())
    End Function

    ''' <summary>The day count that date_priremex turns back into this date.</summary>
    Public Shared Function Day(annee As Integer, mois As Integer, jour As Integer) As Long
        Return CLng(New Date(annee, mois, jour).ToOADate()) - 367
    End Function

    Public Function Section(numero As Long, type As Long) As PriremexFile
        Return Words(numero, type)
    End Function

    ' Fields of a 0000000E / I00000003 field list.
    Public Function TextField(nom As String, valeur As String) As PriremexFile
        Return XorText(nom).Words(3, 1).XorText(valeur)
    End Function
    Public Function WordField(nom As String, valeur As Long) As PriremexFile
        Return XorText(nom).Word(1).Word(valeur)
    End Function
    Public Function AmountField(nom As String, valeur As Double) As PriremexFile
        Return XorText(nom).Word(2).Amount(valeur)
    End Function
    Public Function RefField(nom As String, reference As Long) As PriremexFile
        Return XorText(nom).Words(3, 0, reference)
    End Function

    ''' <summary>The value list of 0000001E: four words, a count, the entries, a label, two words.</summary>
    Public Function ValueList(label As String, ParamArray valeurs As Long()) As PriremexFile
        Return Words(0, 0, 0, 0, valeurs.Length).Words(valeurs).XorText(label).Words(0, 0)
    End Function

    ''' <summary>The tagged value of AddTaggedValueRow.</summary>
    Public Function TaggedValue(nom As Long, valeur As Double) As PriremexFile
        Return Words(0, 2, 0, nom).Amount(valeur)
    End Function

    Public Function ToBytes() As Byte()
        Return contenu.ToArray()
    End Function

    Public Sub Save(chemin As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(chemin)))
        IO.File.WriteAllBytes(chemin, contenu.ToArray())
    End Sub
End Class
