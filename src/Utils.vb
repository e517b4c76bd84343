Public Module Utils
    Public Const EMPTY As String = "empty"
    Public Const SEMESCALAO As String = "Sem Escalão"

    Public Function NomeDisciplinasMoral() As List(Of String)
        Return New String() {"Educação Moral e Religiosa", "Religião Moral Católica", "Religião(Moral(Outras))", "Educação Moral e Religiosa Evangélica"}.ToList
    End Function

    Public Function Percent(ByVal divdendo As Double, ByVal divisor As Double) As Double
        ' A zero divisor gives 0 instead of Infinity or NaN. Example: 3 of 12 gives 25.
        If divisor = 0 Then Return 0
        Return (divdendo / divisor) * 100.0
    End Function

    Public Function Divid(ByVal divdendo As Double, ByVal divisor As Double) As Double
        If divisor = 0 Then Return 0
        Return divdendo / divisor
    End Function
    ''' <summary>
    ''' Builds a numeric format string: 2 gives "0.00", 0 gives "0".
    ''' </summary>
    Public Function DecimalFormat(decimalPlaces As Integer) As String
        If decimalPlaces = 0 Then
            Return "0"
        Else
            Dim str As String = "0."
            For i As Integer = 1 To decimalPlaces
                str = str + "0"
            Next
            Return str
        End If

    End Function

    ''' <summary>
    ''' Trim turns Nothing into "", so Nothing counts as empty. The list match is exact and
    ''' case-sensitive; any number below 1, such as "0.5", also counts as empty.
    ''' </summary>
    Public Function ISEmptyRate(eval As String) As Boolean
        Dim vl As String = Trim(eval)
        Dim emp() As String = {EMPTY, "0", "-1", "-2", "", "null"}
        If emp.Contains(vl) Then Return True
        If IsNumeric(vl) Then
            If CDbl(vl) < 1 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Markers match as case-insensitive substrings anywhere in the trimmed value. Past them, only a
    ''' value ending in A, B or C once trimmed is a band: "A " is not empty, "4" is.
    ''' </summary>
    Public Function ISEmptyAse(escalao As String) As Boolean
        If String.IsNullOrWhiteSpace(escalao) Then Return True
        Dim vl As String = escalao.Trim()
        Dim emp() As String = {EMPTY, "0", SEMESCALAO, " ", "<s/d>"}
        If vl.ContainsAny(emp) Then Return True
        Dim ltr As String = vl.Last.ToString.ToUpper
        Dim isChar As Boolean = {"A", "B", "C"}.Contains(ltr)
        Return Not isChar
    End Function

    ''' <summary>
    ''' True when the grade exists, is not empty and is positive.
    ''' </summary>
    Public Function FindNota(valor As Nota) As Boolean
        Return valor IsNot Nothing AndAlso Not valor.IsEmpty() AndAlso valor.Positive
    End Function

    ''' <summary>
    ''' The score of a grade text: a number reads as itself, and the qualitative grades of the 1.º
    ''' ciclo as the 1 to 5 scale, Muito Bom (MB) 5, Bom (B) 4, Suficiente (S) 3 and Insuficiente
    ''' (I) 2. Any other text scores 0.
    ''' </summary>
    Public Function GetScoreFromString(classification As String) As Double
        If IsNumeric(classification) Then Return CDbl(classification)
        Select Case UCase(Trim(classification))
            Case "MUITO BOM", "MB" : Return 5
            Case "BOM", "B" : Return 4
            Case "SUFICIENTE", "S" : Return 3
            Case "INSUFICIENTE", "I" : Return 2
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Class ids match when equal once trimmed, or when both are numbers of the same value, so
    ''' "07" matches "7".
    ''' </summary>
    Public Function ISSameClass(idClasse As String, idTurma As String) As Boolean
        If Trim(idClasse) = Trim(idTurma) Then Return True
        Return IsNumeric(idClasse) AndAlso IsNumeric(idTurma) AndAlso Val(idClasse) = Val(idTurma)
    End Function

    Public Function HabInList(student As Entities.Student, h As HabEnum(), habilitacaoMaisAlta As Boolean) As Boolean
        Return student.ISInHabilitacoes(h, habilitacaoMaisAlta)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ContainsAny(source As String, values As IEnumerable(Of String)) As Boolean
        Return values.Any(Function(x) source.IndexOf(x, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

End Module
