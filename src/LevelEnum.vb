''' <summary>
''' Defines a fixed catalogue of school years and course levels as shared structure values. Each
''' level carries short and long display names, a numeric ID, a minimum merit grade, a teaching tier
''' and a display position. The shared instances are gathered into All and into per-tier subset
''' arrays. Lookups by ID go through All and use each level's display position as its index, so the
''' two must stay in step. Range queries compare IDs, and equality looks only at the ID.
''' </summary>
Public Structure LevelEnum

    ''' <summary>
    ''' Minimum merit grade for levels 1.º to 9.º; pre-school levels use 0 and every other level
    ''' uses the secondary value below.
    ''' </summary>
    Public Const RATEEXCELENCEELEMENTARY As Integer = 4
    Public Const RATEEXCELENCESECUNDARY As Double = 16.5

    ''' <summary>
    ''' Constructor arguments are short name, long name, ID, minimum merit grade, tier and display
    ''' position; the display position must equal the entry's index in All, and IDs leave gaps (17
    ''' and 24 to 41 are unused, for example).
    ''' </summary>
    Public Shared P3 As New LevelEnum("P3", "Pre 3", 1, 0, DW.NivelDeEnsino.PreEscolar, 0)
    Public Shared P4 As New LevelEnum("P4", "Pre 4", 2, 0, DW.NivelDeEnsino.PreEscolar, 1)
    Public Shared P5 As New LevelEnum("P5", "Pre 5", 3, 0, DW.NivelDeEnsino.PreEscolar, 2)
    Public Shared P6 As New LevelEnum("P6", "Pre 6", 4, 0, DW.NivelDeEnsino.PreEscolar, 3)
    Public Shared Y1 As New LevelEnum("1.º", "1.º Ano", 5, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.PrimeiroCiclo, 4)
    Public Shared Y2 As New LevelEnum("2.º", "2.º Ano", 6, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.PrimeiroCiclo, 5)
    Public Shared Y3 As New LevelEnum("3.º", "3.º Ano", 7, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.PrimeiroCiclo, 6)
    Public Shared Y4 As New LevelEnum("4.º", "4.º Ano", 8, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.PrimeiroCiclo, 7)
    Public Shared Y5 As New LevelEnum("5.º", "5.º Ano", 9, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.SegundoCiclo, 8)
    Public Shared Y6 As New LevelEnum("6.º", "6.º Ano", 10, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.SegundoCiclo, 9)
    Public Shared Y7 As New LevelEnum("7.º", "7.º Ano", 11, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.TerceiroCiclo, 10)
    Public Shared Y8 As New LevelEnum("8.º", "8.º Ano", 12, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.TerceiroCiclo, 11)
    Public Shared Y9 As New LevelEnum("9.º", "9.º Ano", 13, RATEEXCELENCEELEMENTARY, DW.NivelDeEnsino.TerceiroCiclo, 12)
    Public Shared Y10 As New LevelEnum("10.º", "10.º Ano", 14, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Secundario, 13)
    Public Shared Y11 As New LevelEnum("11.º", "11.º Ano", 15, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Secundario, 14)
    Public Shared Y12 As New LevelEnum("12.º", "12.º Ano", 16, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Secundario, 15)
    Public Shared CEF_1A_1 As New LevelEnum("1.º CEF 1A", "CEF 1A - 1", 18, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_1A, 16)
    Public Shared CEF_1A_2 As New LevelEnum("2.º CEF 1A", "CEF 1A - 2", 19, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_1A, 17)
    Public Shared CEF_1B As New LevelEnum("1.º CEF 1B", "CEF 1B", 20, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_1B, 18)
    Public Shared CEF_2_1 As New LevelEnum("1.º CEF 2", "CEF 2 - 1", 21, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_2, 19)
    Public Shared CEF_2_2 As New LevelEnum("2.º CEF 2", "CEF 2 - 2", 22, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_2, 20)
    Public Shared CEF_3 As New LevelEnum("1.º CEF 3", "CEF 3", 23, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_3, 21)
    Public Shared CEF_5_1 As New LevelEnum("1.º CEF 5", "CEF 5 - 1", 42, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_5, 22)
    Public Shared CEF_5_2 As New LevelEnum("2.º CEF 5", "CEF 5 - 2", 43, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_5, 23)
    Public Shared CEF_6 As New LevelEnum("1.º CEF 6", "CEF 6", 44, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_6, 24)
    Public Shared CEF_4 As New LevelEnum("1.º CEF 4", "CEF 4", 47, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.CEF_4, 25)
    ''' <summary>
    ''' Several short names from here on end with a trailing space, so exact string matches against
    ''' them must include it.
    ''' </summary>
    Public Shared Voc2 As New LevelEnum("Voc 2 ", "Vocacional 2º Ciclo", 48, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_2_Ciclo, 26)
    Public Shared Voc3 As New LevelEnum("Voc 3 ", "Vocacional 3º Ciclo", 49, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo, 27)
    Public Shared Voc2_1 As New LevelEnum("Voc 2 - 1 ", "Vocacional 2º Ciclo - 1", 50, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_2_Ciclo_2, 28)
    Public Shared Voc2_2 As New LevelEnum("Voc 2 - 2 ", "Vocacional 2º Ciclo - 2", 51, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_2_Ciclo_2, 29)
    Public Shared Voc2_3_1 As New LevelEnum("Voc 3 - 1 ", "Vocacional 3º Ciclo - 1", 52, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo_2, 30)
    Public Shared Voc2_3_2 As New LevelEnum("Voc 3 - 2 ", "Vocacional 3º Ciclo - 2", 53, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo_2, 31)
    ''' <summary>
    ''' Voc3_1 and Voc3_2 repeat the names of Voc2_3_1 and Voc2_3_2 but differ in ID and tier, so
    ''' names do not identify a level; the same holds for the VocSec entries.
    ''' </summary>
    Public Shared Voc3_1 As New LevelEnum("Voc 3 - 1 ", "Vocacional 3º Ciclo - 1", 54, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo_3, 32)
    Public Shared Voc3_2 As New LevelEnum("Voc 3 - 2 ", "Vocacional 3º Ciclo - 2", 55, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo_3, 33)
    Public Shared Voc3_3 As New LevelEnum("Voc 3 - 3 ", "Vocacional 3º Ciclo - 3", 56, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_3_Ciclo_3, 34)
    Public Shared VocSec1_1 As New LevelEnum("Voc Sec - 1 ", "Vocacional Sec - 1", 57, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_1, 35)
    Public Shared VocSec2_1 As New LevelEnum("Voc Sec - 1 ", "Vocacional Sec - 1", 58, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_2, 36)
    Public Shared VocSec2_2 As New LevelEnum("Voc Sec - 2 ", "Vocacional Sec - 2", 59, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_2, 37)
    Public Shared VocSec3_1 As New LevelEnum("Voc Sec - 1 ", "Vocacional Sec - 1", 60, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_3, 38)
    Public Shared VocSec3_2 As New LevelEnum("Voc Sec - 2 ", "Vocacional Sec - 2", 61, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_3, 39)
    Public Shared VocSec3_3 As New LevelEnum("Voc Sec - 3 ", "Vocacional Sec - 3", 62, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Vocacional_Sec_3, 40)
    ''' <summary>
    ''' Professional and recurrent years take IDs above 100, which places them after every other
    ''' level in ID comparisons.
    ''' </summary>
    Public Shared Y10Pro As New LevelEnum("10.ºP ", "10.º Ano P", 101, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Profissional, 41)
    Public Shared Y11Pro As New LevelEnum("11.ºP", "11.º Ano P", 102, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Profissional, 42)
    Public Shared Y12Pro As New LevelEnum("12.ºP", "12.º Ano P", 103, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Profissional, 43)
    Public Shared EFA As New LevelEnum("EFA", "EFA", 104, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.EFA, 44)
    Public Shared Y10Rec As New LevelEnum("10.ºRec ", "10.º Ano Rec", 105, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Recorrente, 45)
    Public Shared Y11Rec As New LevelEnum("11.ºRec", "11.º Ano Rec", 106, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Recorrente, 46)
    Public Shared Y12Rec As New LevelEnum("12.ºRec", "12.º Ano Rec", 107, RATEEXCELENCESECUNDARY, DW.NivelDeEnsino.Recorrente, 47)

    Public Property NomeReduzido As String
    Public Property NomeLongo As String
    Public Property ID As Integer
    Public Property MinimoNotaMerito As Double
    Public Property OrdemDeVisualizacao As Integer
    Public Property NivelDeEnsino As NivelDeEnsino

    ''' <summary>
    ''' Shared initializers run in declaration order, so this array must stay after the instances it
    ''' lists or it would hold default values; being structures, its entries are copies taken at
    ''' that moment, and their positions 0 to 47 are what GetLevelByID indexes.
    ''' </summary>
    Public Shared ReadOnly All() As LevelEnum = {P3, P4, P5, P6, Y1, Y2, Y3, Y4, Y5, Y6, Y7, Y8, Y9, Y10, Y11, Y12, CEF_1A_1, CEF_1A_2, CEF_1B, CEF_2_1, CEF_2_2,
        CEF_3, CEF_5_1, CEF_5_2, CEF_6, CEF_4, Voc2, Voc3, Voc2_1, Voc2_2, Voc2_3_1, Voc2_3_2, Voc3_1, Voc3_2, Voc3_3, VocSec1_1, VocSec2_1, VocSec2_2, VocSec3_1, VocSec3_2, VocSec3_3, Y10Pro, Y11Pro, Y12Pro, EFA, Y10Rec, Y11Rec, Y12Rec}

    Public Shared ReadOnly AnosPre() As LevelEnum = {P3, P4, P5, P6}
    Public Shared ReadOnly AnosBasico() As LevelEnum = {Y1, Y2, Y3, Y4, Y5, Y6, Y7, Y8, Y9}
    ''' <summary>
    ''' Only the regular secondary years; professional, recurrent and EFA levels are grouped
    ''' separately, and EFA appears in no subset array, only in All.
    ''' </summary>
    Public Shared ReadOnly AnosSecundario() As LevelEnum = {Y10, Y11, Y12}
    Public Shared ReadOnly AnosProfissional() As LevelEnum = {Y10Pro, Y11Pro, Y12Pro}
    Public Shared ReadOnly AnosCEF() As LevelEnum = {CEF_1A_1, CEF_1A_2, CEF_1B, CEF_2_1, CEF_2_2, CEF_3, CEF_5_1, CEF_5_2, CEF_6, CEF_4}
    Public Shared ReadOnly AnosVocacional() As LevelEnum = {Voc2, Voc3, Voc2_1, Voc2_2, Voc2_3_1, Voc2_3_2, Voc3_1, Voc3_2, Voc3_3, VocSec1_1, VocSec2_1, VocSec2_2, VocSec3_1, VocSec3_2, VocSec3_3}
    Public Shared ReadOnly AnosRecorrente() As LevelEnum = {Y10Rec, Y11Rec, Y12Rec}

    Public Shared Function GetLevelsBelow(ano As LevelEnum) As List(Of LevelEnum)
        ' Keeps All's order and a strictly smaller ID; for Y1 (ID 5) that gives P3 to P6, and for
        ' Y10Pro (ID 101) it includes every CEF and vocational level.
        Return (From x As LevelEnum In All Where x.ID < ano.ID).ToList
    End Function

    Public Shared Function GetLevelsBetween(first As LevelEnum, last As LevelEnum) As List(Of LevelEnum)
        ' Both bounds are inclusive; Y10 and Y12 (IDs 14 and 16) give the three regular secondary
        ' years, and a first ID above the last gives an empty list.
        Return (From x As LevelEnum In All Where (x.ID >= first.ID And x.ID <= last.ID)).ToList
    End Function

    Public Shared Function GetLevelByID(id As Integer) As LevelEnum
        ' The ID-to-position map is rebuilt on each call and the position indexes All; ID 42 maps
        ' to 22, and All(22) is CEF_5_1. An unknown ID makes the dictionary indexer throw
        ' KeyNotFoundException.
        Dim dico As Dictionary(Of Integer, Integer) = All.ToDictionary(Function(k) k.ID, Function(v) v.OrdemDeVisualizacao)
        Return All(dico(id))
    End Function

    Public Shared Function TryGetLevelByID(id As Integer) As LevelEnum?
        Dim dico As Dictionary(Of Integer, Integer) = All.ToDictionary(Function(k) k.ID, Function(v) v.OrdemDeVisualizacao)
        ' Same lookup, but an unknown ID yields an empty nullable instead of an exception.
        TryGetLevelByID = If(dico.ContainsKey(id), CType(All(dico(id)), LevelEnum?), Nothing)
    End Function

    Public Shared Function GetLevelByOrderProfissional(ordem As Integer) As LevelEnum
        ' Maps a regular secondary ID to its professional counterpart, so 15 gives Y11Pro (ID
        ' 102); any other value returns Nothing, which for a structure is a default instance with
        ' ID 0 and no names.
        If ordem = Y10.ID Then Return Y10Pro
        If ordem = Y11.ID Then Return Y11Pro
        If ordem = Y12.ID Then Return Y12Pro

        Return Nothing
    End Function

    Public Shared Function GetLevelByOrderRecorrente(ordem As Integer) As LevelEnum
        ' Same mapping to the recurrent levels, so 14 gives Y10Rec (ID 105), with the same default
        ' result for other values.
        If ordem = Y10.ID Then Return Y10Rec
        If ordem = Y11.ID Then Return Y11Rec
        If ordem = Y12.ID Then Return Y12Rec

        Return Nothing
    End Function

    Private Sub New(nomeReduzido As String, nomeLongo As String, ordem As Integer, minimoNotaMerito As Double, nivel As NivelDeEnsino, ordemVisualizacao As Integer)
        Me.NomeReduzido = nomeReduzido
        Me.NomeLongo = nomeLongo
        ' The ordem argument is stored as ID, while ordemVisualizacao becomes the display position
        ' used to index All.
        Me.ID = ordem
        Me.MinimoNotaMerito = minimoNotaMerito
        Me.NivelDeEnsino = nivel
        Me.OrdemDeVisualizacao = ordemVisualizacao

    End Sub

    ''' <summary>
    ''' Levels are equal when their IDs are.
    ''' </summary>
    Public Shared Operator =(a As LevelEnum, b As LevelEnum) As Boolean
        ' No listed level has ID 0, so a default instance compares unequal to every one of them.
        Return a.ID = b.ID
    End Operator

    Public Shared Operator <>(a As LevelEnum, b As LevelEnum) As Boolean
        Return a.ID <> b.ID
    End Operator

End Structure
