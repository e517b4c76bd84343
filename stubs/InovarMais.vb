' Stand-in for the outside library InovarMais.Core, which no registry serves: only the members DW calls.
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace InovarMais.Core.Extensions
    Public Module DateExtensions
        ''' <summary>
        ''' Formats a date as dd/MM/yyyy, zero-padded, whatever the current culture.
        ''' </summary>
        <Extension()>
        Public Function To_ddmmyyyy_ZeroPadded(d As DateTime) As String
            Return d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace

Namespace InovarMais.Core.Extensions.Collections
    Public Module Lists
        ''' <summary>
        ''' The distinct keys that selector gives, in order of first appearance.
        ''' </summary>
        <Extension()>
        Public Function Distinct(Of T, TKey)(source As IEnumerable(Of T), selector As Func(Of T, TKey)) As IEnumerable(Of TKey)
            Return Enumerable.Distinct(source.Select(selector))
        End Function

        <Extension()>
        Public Function IsIn(Of T)(value As T, values As IEnumerable(Of T)) As Boolean
            Return values.Contains(value)
        End Function

        ''' <summary>
        ''' The value stored under key, or defaultValue when the key is absent.
        ''' </summary>
        <Extension()>
        Public Function [Try](Of TKey, TValue)(dict As IDictionary(Of TKey, TValue), key As TKey, defaultValue As TValue) As TValue
            Dim value As TValue = Nothing
            Return If(dict.TryGetValue(key, value), value, defaultValue)
        End Function
    End Module
End Namespace

Namespace InovarMais.Core.Extensions.Statistical
    Public Module Statistics
        ''' <summary>
        ''' The arithmetic mean: an empty sequence gives NaN (0 / 0).
        ''' </summary>
        <Extension()>
        Public Function Mean(values As IEnumerable(Of Double)) As Double
            Return values.Sum() / values.Count()
        End Function

        ''' <summary>
        ''' The mean of the values that read as numbers; other text, such as a qualitative grade, is left out.
        ''' </summary>
        <Extension()>
        Public Function Mean(values As IEnumerable(Of String)) As Double
            Return Mean(values.Where(Function(x) IsNumeric(x)).Select(Function(x) CDbl(x)))
        End Function
    End Module
End Namespace
